Imports Spring.Objects.Factory.Xml
Imports Spring.Objects.Factory
Imports Spring.Objects.Events
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.Core
Imports Prilelia.API.Framework.Validation
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.DTO.Base.Interfaces

''' <summary>
''' An Excelerator factory can be thought of as similar to the factory design pattern and is
''' needed to support the behaviour within the Application Installer to avoid dependencies
''' linking to the underlying project. See ExceleratorBase for further details.
''' </summary>
''' <remarks></remarks>
Public MustInherit Class ExceleratorFactory : Inherits ExceleratorFactoryBase

    Protected Sub New()
    End Sub

    ''' <summary>
    ''' Where the module's object definitions are, e.g. "assembly://Asm/Ns/ModuleObjects.xml".
    ''' </summary>
    Protected MustOverride ReadOnly Property AssemblyPath As String

    Private _applicationContext As Spring.Context.IApplicationContext

    ''' <summary>
    ''' The module's objects, made from its definitions on first use.
    ''' </summary>
    Protected ReadOnly Property ApplicationContext As Spring.Context.IApplicationContext
        Get
            If _applicationContext Is Nothing Then
                BeforeCreateContext()
                _applicationContext = New Spring.Context.Support.XmlApplicationContext(AssemblyPath)
            End If
            Return _applicationContext
        End Get
    End Property

    ''' <summary>
    ''' The module comes from its object definitions, not from the add-in's container.
    ''' </summary>
    Protected Overrides Function InternalCreateExcelerator(parentScope As Autofac.ILifetimeScope) As Core.ExceleratorBase
        IxleVo.ExceleratorBase.BeginModuleScope(parentScope)
        Return CreateExcelerator()
    End Function

    Protected Overrides ReadOnly Property ObjectConfiguration As Autofac.Module
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable Function CreateExcelerator() As Core.ExceleratorBase
        Dim excelerator As Core.ExceleratorBase = ApplicationContext.GetObject("Excelerator")
        Dim configProvider As IConfigurationProvider = ApplicationContext.GetObject("ConfigurationProvider")
        Dim companyNameProvider As ICompanyNameProvider = ApplicationContext.GetObject("CompanyNameProvider")
        AddHandler configProvider.GetCompany, AddressOf excelerator.GetEnteredCompany
        AddHandler companyNameProvider.GetCompany, AddressOf excelerator.GetEnteredCompany

        'load all ignorable events raisers, so that any events they raise can be ignored.
        Dim ignorables = DirectCast(ApplicationContext.GetObjectsOfType(GetType(IIgnorableEventRaiser)), IDictionary)
        For Each ie In ignorables
            Dim entry As DictionaryEntry = CType(ie, DictionaryEntry)
            Dim objInstance As Object = entry.Value
            CType(ApplicationContext, IEventRegistry).PublishEvents(objInstance)
        Next
        CType(ApplicationContext, IEventRegistry).Subscribe(excelerator, GetType(IIgnorableEventRaiser))

        Return excelerator

    End Function

    Protected Overrides Sub BeforeCreateContext()
        'Register Prilelia validation parser
        NamespaceParserRegistry.RegisterParser(GetType(PrileliaValidationParser))
    End Sub

End Class
