Imports Castle.Windsor
Imports Castle.MicroKernel.Registration
Imports Prilelia.Excelerator
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.Configuration
Imports Prilelia.Excelerator.Shared
Imports Prilelia.Excelerator.ExcelInterface
Imports Prilelia.Excelerator.IxleVo.Standard.Configuration
Imports Prilelia.Excelerator.Standard.Configuration
Imports Prilelia.Excelerator.Standard.Interfaces
Imports Prilelia.Excelerator.IxleVo.Standard.Data
Imports Prilelia.Excelerator.IxleVo.Standard.Forms
Imports Prilelia.Excelerator.Standard

''' <summary>
''' Provides a shared object to locate the windsor container. Use as follows:
''' Dim simObj As ISimpleObj = ContainerProvider.GetContainer.Resolve(Of ISimpleObj)()
''' use this class with all services, views and presenters both from interface components and core assemblies
''' </summary>
Public Class ContainerProvider
    Private Shared _container As IWindsorContainer

    Public Shared Function GetContainer() As IWindsorContainer
        If _container Is Nothing Then
            _container = New WindsorContainer
            'The module factories make each module in a scope of this container, which sends the
            'module's events to the add-in's dialogs.
            Dim modules As New Autofac.ContainerBuilder
            Autofac.Events.RegistrationExtensions.RegisterEventing(modules)
            Autofac.RegistrationExtensions.Register(modules, Function(c) _container.Resolve(Of Prilelia.API.Types.Interfaces.IPluginsPath)()).As(Of Prilelia.API.Types.Interfaces.IPluginsPath)()
            Autofac.RegistrationExtensions.RegisterType(Of ExceleratorFactoryBase.GlobalEventHandler)(modules).As(Of ExceleratorFactoryBase.GlobalEventHandler, Autofac.Events.IHandleEvent(Of Prilelia.Excelerator.Types.Events.IGlobalEvent))().InstancePerLifetimeScope()
            Autofac.RegistrationExtensions.Register(modules, Function(c) CType(AddinExpress.MSO.ADXAddinModule.CurrentInstance.HostApplication, Microsoft.Office.Interop.Excel.Application)).SingleInstance()
            Autofac.RegistrationExtensions.Register(modules, Function(c) New ExcelUIBroker(Function() AddinExpress.MSO.ADXAddinModule.CurrentInstance.HostApplication.Version, _container.Resolve(Of IPaneProvider)(),
                                                           _container.Resolve(Of IExConfiguration)(), Nothing)).As(Of Autofac.Events.IHandleEvent(Of Prilelia.Excelerator.Types.Events.IClientUIEvent))().SingleInstance()
            Dim modulesScope = modules.Build()
            'Register core shared assembly here:
            With _container
                .Register(Component.For(Of ISpreadsheetAPI)().ImplementedBy(Of ExcelSpreadsheetAPI).LifestyleSingleton)
                .Register(Component.For(Of IModuleOrderProvider)().ImplementedBy(Of ModuleOrderListProvider).LifestyleSingleton.DependsOn(Dependency.OnValue("FileName", "StandardModuleList")))
                .Register(Component.For(Of IAssemblyDefinitionsDAO)().ImplementedBy(Of AssemblyDefinitionsDAO).LifestyleSingleton)
                .Register(Component.For(Of IAssemblyLoader)().ImplementedBy(Of AssemblyLoader).LifestyleSingleton.DependsOn(
                          Dependency.OnValue(Of Autofac.ILifetimeScope)(modulesScope), Dependency.OnValue(Of Autofac.Events.IEventPublisher)(Autofac.ResolutionExtensions.Resolve(Of Autofac.Events.IEventPublisher)(modulesScope))))
                'The modules' event publisher, through which the loaders show errors and the range designer tells the modules
                .Register(Component.For(Of Autofac.Events.IEventPublisher)().Instance(Autofac.ResolutionExtensions.Resolve(Of Autofac.Events.IEventPublisher)(modulesScope)))
                'Resolve the Loader object with the standard loader
                .Register(Component.For(Of ExceleratorLoader)().ImplementedBy(Of StandardExceleratorLoader).LifestyleSingleton)
                'Here we specify the abstract Config as being specifically of type StandardExConfig, this instance will have additional Standard specific props and functions
                '(also under the configuration interface the ribbon's module groups and the range designer read):
                .Register(Component.For(Of IExConfiguration, Prilelia.Excelerator.Types.Configuration.IExConfiguration)().ImplementedBy(Of StandardExConfiguration).LifestyleSingleton)
                'register the module specific items:
                .Register(Component.For(Of IConnectionConfig)().ImplementedBy(Of ConnectionConfig).LifestyleSingleton)
                .Register(Component.For(Of IConnectionServices)().ImplementedBy(Of ConnectionServices).LifestyleSingleton)
                'Note: regardless of whether this connection has been initiated by the user or by an autoload, we will generally not allow multiple
                '     instances of the same user control to be opened for the same file - so we use the singleton lifestyle to enforce this.
                .Register(Component.For(Of ConnectionEntry)().ImplementedBy(Of ConnectionEntry).LifestyleSingleton)
                .Register(Component.For(Of MasterConnection)().ImplementedBy(Of MasterConnection).LifestyleSingleton)
                'Here we register the database provider
                .Register(Component.For(Of IMasterDbProvider)().ImplementedBy(Of MasterDbProvider).LifestyleSingleton)
                .Register(Component.For(Of IExcelCompaniesDAO)().ImplementedBy(Of ExcelCompaniesDAO).LifestyleSingleton)
                .Register(Component.For(Of ModuleRibbonLoader)().ImplementedBy(Of StandardModuleRibbonLoader).LifestyleSingleton)
                .Register(Component.For(Of IStandardExceleratorServicesProvider)().ImplementedBy(Of StandardExceleratorServices).LifestyleSingleton)
            End With

            'Register the instance of the client project's configuration as an IStandardExConfiguration named as ConfigInst
            Dim exConfig As StandardExConfiguration = _container.Resolve(Of IExConfiguration)()
            _container.Register(Component.For(Of IStandardExConfiguration)().Instance(exConfig).Named("ConfigInst"))
        End If
        'start with this instance
        Return _container
    End Function
End Class
