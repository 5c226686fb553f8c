' Declares the contracts the server types rely on: per-module permission checks, a version and
' active user source, a replaceable clock, plugin hooks, custom field copy and validation, and
' per-DTO options. The access check, version provider, clock and authorisation check interfaces
' all inherit IReset, so each can also be handled as an IReset. The interfaces hold no state or
' order of calls themselves; the attributes on their members are there for whatever code inspects
' them.
Imports Autofac.Events
Imports Prilelia.DTO.Base.Attributes

#Region " Prilelia.Sage200.Server.Types.Interfaces "

Namespace Interfaces
#Region " Interface: Access Checks"
    ''' <summary>
    ''' Every member carries CompanyPermissionRequired, including the per-form IsAllowed, so code
    ''' that reads the attribute finds it on each method.
    ''' </summary>
    Public Interface IModuleAccessCheck
        Inherits Prilelia.DTO.Base.Interfaces.IReset

        <CompanyPermissionRequired()> Function CanAmend() As Boolean
        <CompanyPermissionRequired()> Function CanDelete() As Boolean
        <CompanyPermissionRequired()> Function CanAdd() As Boolean
        <CompanyPermissionRequired()> Function CanEnquire() As Boolean
        <CompanyPermissionRequired()> Function CanBrowse() As Boolean
        <CompanyPermissionRequired()> Function NeedAccess() As Boolean
        <CompanyPermissionRequired()> Function IsAllowed(formName As String) As Boolean

    End Interface
#End Region

#Region " Interface: Sage Version Provider"
    Public Interface ISageVersionProvider
        Inherits Prilelia.DTO.Base.Interfaces.IReset

        Property SageVersion() As Integer
        Property SageBuildVersion() As Integer
        Property ActiveUserName() As String

    End Interface
#End Region

#Region " Interface: Date/Time Provider"
    ''' <summary>
    ''' Reading time through this provider instead of DateTime directly lets an implementation
    ''' return a fixed or adjusted clock, with Now and Today supplied separately.
    ''' </summary>
    Public Interface IDateTimeProvider
        Inherits Prilelia.DTO.Base.Interfaces.IReset

        ReadOnly Property Now As DateTime
        ReadOnly Property Today As DateTime

    End Interface
#End Region

    Public Interface ICRMSettings
        Function ReadSettings() As CRMSettingsDTO
    End Interface

#Region " Interfaces: Plugins "

    ''' <summary>
    ''' Run takes the server API as Object, so an implementation has to cast it to the type it
    ''' expects.
    ''' </summary>
    Public Interface IPluginServerAPI
        Sub Run(serverApi As Object)
        ReadOnly Property ModuleNames As List(Of String)
    End Interface

    Public Interface IPluginSageObjects
        Property PluginSageObjects As List(Of Object)
    End Interface

#End Region

    ''' <summary>
    ''' Each operation has one overload for ExtendedBusinessDTO and one for ExtendedMainBusinessDTO,
    ''' and the compiler picks between them by the declared type of the DTO argument.
    ''' </summary>
    Public Interface ICustomFieldsSupport
        Function GetCustomFields() As CustomFields
        Sub CopyDataFromSageObject(sageObject As Object, businessObject As ExtendedBusinessDTO)
        Sub CopyDataFromSageObject(sageObject As Object, businessObject As ExtendedMainBusinessDTO)
        Sub EndUpdate(sageObject As Object, businessObject As ExtendedBusinessDTO)
        Sub EndUpdate(sageObject As Object, businessObject As ExtendedMainBusinessDTO)
        ''' <summary>
        ''' The Boolean result reports whether the data is valid, and the reason comes back through
        ''' the ByRef errorMessage, so the caller reads it from the variable it passed.
        ''' </summary>
        Function Validate(sageObject As Object, businessObject As ExtendedBusinessDTO, ByRef errorMessage As String) As Boolean
        Function Validate(sageObject As Object, businessObject As ExtendedMainBusinessDTO, ByRef errorMessage As String) As Boolean
    End Interface

    Public Interface IAuthorisationCheck
        Inherits Prilelia.DTO.Base.Interfaces.IReset
        Function IsAllowed(typeName As String) As Boolean
    End Interface

    Public Interface ISageObject
        Property SageObject() As Object
        Property SageActiveLock() As Object
    End Interface

    Public Interface IExternalObjectDetails
        Property ExternalIDFieldName() As String
        Property CanOverWrite() As Boolean
    End Interface

    ''' <summary>
    ''' ActionIfNoValidLines uses NoValidLinesAction, where Cancel equals ThrowError and Ignore and
    ''' Skip both equal IgnoreIt, so either spelling stores the same value.
    ''' </summary>
    Public Interface IDtoOptions
        Property ActionIfNoValidLines() As NoValidLinesAction
        Property IgnoreZeroValue() As Boolean
        Property IsIgnored() As Boolean
    End Interface

End Namespace

#End Region

''' <summary>
''' This interface sits outside the Interfaces namespace, and the DTO it exposes holds three spare
''' dates, texts, numbers and flags.
''' </summary>
Public Interface ISpareDataFields
    Property SpareData As SpareDataDTO
End Interface
