Imports Autofac
Imports Autofac.Events
Imports Prilelia.API.Types.Core
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Types.Licence
Imports Prilelia.DTO.Base.Interfaces
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Types

Namespace Sage200Modules

    ''' <summary>The one double: the licence check that the program hands to every business API.</summary>
    Public Class ModuleLicence
        Implements ILicenceCheck

        Public Property Summary As New LicenceDataDTO With {.IsLicenced = True, .LicenceType = LicenceType.Standard}
        Public ReadOnly Property AskedFor As New List(Of String)

        Public Function GetLicenceSummary(productCode As String) As LicenceDataDTO Implements ILicenceCheck.GetLicenceSummary
            AskedFor.Add(productCode)
            Return Summary
        End Function

        Public ReadOnly Property LicenceType As LicenceType Implements ILicenceCheck.LicenceType
            Get
                Return LicenceType.Standard
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A server module's scope as the add-in joins it: the shell's eventing and cache, the licence
    ''' check of the client bindings, then the module's server bindings; the session logged in to
    ''' the demo company. The tests that post run in the collection of the other server modules'
    ''' tests, one after another, and read back only what they posted themselves.
    ''' </summary>
    Public Module SageScope
        Public Const Company As String = "Sage 200 company"

        Public Function Build(serverBindings As Autofac.Module, Optional licence As ModuleLicence = Nothing) As IContainer
            Dim builder As New ContainerBuilder()
            builder.RegisterEventing()
            builder.Register(Function(c) New CacheManager()).SingleInstance().As(Of IHandleEvent(Of CompanyChangedEvent))().As(Of ICacheManager)()
            builder.RegisterInstance(If(licence, New ModuleLicence())).As(Of ILicenceCheck)()
            builder.RegisterModule(serverBindings)
            Dim container = builder.Build()
            Dim application = container.Resolve(Of ISageApplication)()
            application.Connect()
            application.SetActiveCompany("Prilelia Demo Ltd")
            Return container
        End Function

        ''' <summary>The module's API as the client receives it, flagged as the Excelerator product.</summary>
        Public Function Api(Of T)(container As IContainer) As T
            Dim result = container.Resolve(Of T)()
            Dim licencing = TryCast(result, ILicencingAPI)
            If licencing IsNot Nothing Then licencing.IsExcelerator = True
            Return result
        End Function

        ''' <summary>The messages a save gave back, one a line, for an assertion to show.</summary>
        Public Function Errors(dto As Prilelia.DTO.Base.MainBusinessDTO) As String
            Return String.Join(vbLf, dto.ErrorList.Select(Function(e) e.MessageId & ": " & e.Description))
        End Function
    End Module

End Namespace
