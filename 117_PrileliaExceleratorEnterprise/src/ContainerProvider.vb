Imports Castle.Windsor
Imports Castle.MicroKernel.Registration
Imports System.ServiceModel.Dispatcher
Imports Prilelia.Excelerator
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.Configuration
Imports Prilelia.Excelerator.Shared
Imports Prilelia.Excelerator.ExcelInterface
Imports Prilelia.Excelerator.Standard
Imports Prilelia.Excelerator.Standard.Configuration
Imports Prilelia.Excelerator.Authentication.Core
Imports Prilelia.Excelerator.Authentication.Interfaces
Imports Prilelia.Excelerator.Enterprise.Common
Imports Prilelia.Excelerator.Enterprise.Common.Core

''' <summary>
''' The container of the Enterprise edition, which 103 takes when its settings name this assembly
''' (ContainerAssembly = Prilelia.Excelerator.Enterprise): the Enterprise loader and ribbon, the
''' Prilelia.Enterprise.*.AddinDef.xml module definitions, the log-in to the central server and the
''' client's WCF services (112's WindsorInstaller).
''' </summary>
Public Class ContainerProvider
    Private Shared _container As IWindsorContainer

    ''' <summary>
    ''' Builds the container on the first call and returns that same instance on every later call.
    ''' </summary>
    Public Shared Function GetContainer() As IWindsorContainer
        ' Only the first call reaches the registrations below; later calls go straight to the
        ' return.
        If _container Is Nothing Then
            ' The shared field is set before the Autofac registrations. Their lambdas read
            ' _container only when a module resolves them, and they need it to hold this Windsor
            ' container by then.
            _container = New WindsorContainer
            'The module factories make each module in a scope of this container, which sends the
            'module's events to the add-in's dialogs.
            Dim modules As New Autofac.ContainerBuilder
            ' Module scopes need this eventing support so that an IEventPublisher can be resolved
            ' from the built scope and handed to the assembly loader below.
            Autofac.Events.RegistrationExtensions.RegisterEventing(modules)
            ' A module scope gets the plug-ins path from Windsor, which the lambda asks each time
            ' Autofac resolves it.
            Autofac.RegistrationExtensions.Register(modules, Function(c) _container.Resolve(Of Prilelia.API.Types.Interfaces.IPluginsPath)()).As(Of Prilelia.API.Types.Interfaces.IPluginsPath)()
            ' Each lifetime scope gets its own GlobalEventHandler. It is exposed both as itself
            ' and as a handler of IGlobalEvent, so the same instance serves both requests within a
            ' scope.
            Autofac.RegistrationExtensions.RegisterType(Of ExceleratorFactoryBase.GlobalEventHandler)(modules).As(Of ExceleratorFactoryBase.GlobalEventHandler, Autofac.Events.IHandleEvent(Of Prilelia.Excelerator.Types.Events.IGlobalEvent))().InstancePerLifetimeScope()
            ' The running add-in's host is cast to the Excel Application. Because of
            ' SingleInstance, it is read once and then kept.
            Autofac.RegistrationExtensions.Register(modules, Function(c) CType(AddinExpress.MSO.ADXAddinModule.CurrentInstance.HostApplication, Microsoft.Office.Interop.Excel.Application)).SingleInstance()
            ' A single ExcelUIBroker handles client UI events. It reads the host's version through
            ' a delegate, takes the pane provider and configuration from Windsor, and gets Nothing
            ' as its last argument.
            Autofac.RegistrationExtensions.Register(modules, Function(c) New ExcelUIBroker(Function() AddinExpress.MSO.ADXAddinModule.CurrentInstance.HostApplication.Version, _container.Resolve(Of IPaneProvider)(),
                                                           _container.Resolve(Of IExConfiguration)(), Nothing)).As(Of Autofac.Events.IHandleEvent(Of Prilelia.Excelerator.Types.Events.IClientUIEvent))().SingleInstance()
            ' Build fixes the Autofac registrations above. Its root scope is the one the assembly
            ' loader receives.
            Dim modulesScope = modules.Build()
            With _container
                ' The installer's components are registered first; the lines after it add the
                ' Enterprise-specific types.
                .Install(New WindsorInstaller())
                ' The module order comes from the list named EnterpriseModuleList, passed as the
                ' provider's FileName dependency.
                .Register(Component.For(Of IModuleOrderProvider)().ImplementedBy(Of ModuleOrderListProvider).LifestyleSingleton.DependsOn(Dependency.OnValue("FileName", "EnterpriseModuleList")))
                .Register(Component.For(Of IAssemblyDefinitionsDAO)().ImplementedBy(Of EnterpriseAssemblyDefinitionsDAO).LifestyleSingleton)
                ' The loader receives the Autofac root scope and that scope's event publisher as
                ' fixed values, so the modules it loads share those registrations.
                .Register(Component.For(Of IAssemblyLoader)().ImplementedBy(Of AssemblyLoader).LifestyleSingleton.DependsOn(
                          Dependency.OnValue(Of Autofac.ILifetimeScope)(modulesScope), Dependency.OnValue(Of Autofac.Events.IEventPublisher)(Autofac.ResolutionExtensions.Resolve(Of Autofac.Events.IEventPublisher)(modulesScope))))
                ' Requests for ExceleratorLoader and ModuleRibbonLoader resolve to the Enterprise
                ' subclasses.
                .Register(Component.For(Of ExceleratorLoader)().ImplementedBy(Of EnterpriseExceleratorLoader).LifestyleSingleton)
                .Register(Component.For(Of IExConfiguration)().ImplementedBy(Of StandardExConfiguration).LifestyleSingleton)
                .Register(Component.For(Of ModuleRibbonLoader)().ImplementedBy(Of EnterpriseModuleRibbonLoader).LifestyleSingleton)
                'The log-in to the central server, with the inspector that carries its token.
                .Register(Component.For(Of IAuthenticationUIProvider)().ImplementedBy(Of AuthenticationUIProvider).LifestyleSingleton)
                ' The provider takes the IClientMessageInspector registered under the name
                ' LoginMessageInspector, not just any inspector. That named component has to exist
                ' in the container when the provider is resolved.
                .Register(Component.For(Of IAuthenticationProvider)().ImplementedBy(Of AuthenticationProvider).LifestyleSingleton.DependsOn(
                          Dependency.OnComponent(GetType(IClientMessageInspector), "LoginMessageInspector")))
            End With
        End If
        ' Same instance on every call after the first.
        Return _container
    End Function
End Class
