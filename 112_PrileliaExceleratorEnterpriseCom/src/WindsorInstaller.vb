' Registers the add-in's services with a Castle Windsor container, each as a singleton so every
' resolve shares one instance. It maps the message header provider, the login message inspector,
' the company name and enterprise details providers, the options entry, the spreadsheet and Excel
' range services, and the single-company browser.
Imports Castle.MicroKernel.Registration
Imports Castle.MicroKernel.SubSystems.Configuration
Imports Castle.Windsor
Imports Prilelia.Excelerator.Enterprise.Common.Service.Core
Imports System.ServiceModel.Dispatcher
Imports Prilelia.Excelerator.Enterprise.Common.Core


Public Class WindsorInstaller
                        Implements IWindsorInstaller

    Public Sub Install(ByVal container As IWindsorContainer, ByVal store As Castle.MicroKernel.SubSystems.Configuration.IConfigurationStore) Implements IWindsorInstaller.Install

        container.Register(Component.For(Of IMessageHeaderProvider).ImplementedBy(Of MessageHeaderProvider).LifestyleSingleton())
        ' The registration carries a name, so this inspector can also be resolved by that key.
        container.Register(Component.For(Of IClientMessageInspector).ImplementedBy(Of MessageInspector).Named("LoginMessageInspector").LifestyleSingleton())
        container.Register(Component.For(Of Prilelia.Excelerator.Interfaces.ICompanyNameProvider).ImplementedBy(Of CompanyNameProvider).LifestyleSingleton)
        container.Register(Component.For(Of IEnterpriseExceleratorDetailsProvider).ImplementedBy(Of EnterpriseExceleratorDetailsProvider).LifestyleSingleton)
        container.Register(Component.For(Of Prilelia.Excelerator.Core.IOptionEntry).ImplementedBy(Of Prilelia.Excelerator.Shared.OptionsEntry).LifestyleSingleton())
        container.Register(Component.For(Of Prilelia.Excelerator.Interfaces.ISpreadsheetAPI).ImplementedBy(Of Prilelia.Excelerator.ExcelInterface.ExcelSpreadsheetAPI).LifestyleSingleton())
        ' Registered against its own concrete type, so consumers must request SpreadsheetIOAPI
        ' itself rather than an interface.
        container.Register(Component.For(Of Prilelia.Excelerator.SpreadsheetInterface.SpreadsheetIOAPI).ImplementedBy(Of Prilelia.Excelerator.SpreadsheetInterface.SpreadsheetIOAPI).LifestyleSingleton())
        container.Register(Component.For(Of Prilelia.Excelerator.Interfaces.IRangeGroupStatus).ImplementedBy(Of Prilelia.Excelerator.ExcelInterface.ExcelRangeGroupStatus).LifestyleSingleton())
        container.Register(Component.For(Of Prilelia.Excelerator.Interfaces.ISpreadsheetIO).ImplementedBy(Of Prilelia.Excelerator.ExcelInterface.ExcelSpreadsheetIO).LifestyleSingleton())
        container.Register(Component.For(Of Prilelia.Excelerator.ExcelInterface.IExcelRangeNames).ImplementedBy(Of Prilelia.Excelerator.ExcelInterface.ExcelRangeNames).LifestyleSingleton())
        ' Company browsing resolves to the single-select CompanyBrowse, and since it is a
        ' singleton, that class resets its selection at the start of every call.
        container.Register(Component.For(Of Prilelia.Excelerator.Core.IBrowseCompany).ImplementedBy(Of Browse.CompanyBrowse).LifestyleSingleton)

    End Sub
End Class
