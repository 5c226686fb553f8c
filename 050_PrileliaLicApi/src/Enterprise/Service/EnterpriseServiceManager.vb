' Holds the collaborators and adapters used to check in and register an enterprise licence server
' with the remote licence service. EnterpriseServiceManager holds a plain check-in task, a
' user-list check-in task and a register object, all fixed at construction.
' EnterpriseUserListCheckIn attaches a product list to a check-in request before sending it, while
' EnterpriseCheckIn sends the request as it is. EnterpriseRegisterExtractor reads the registration
' request from a store and passes it, with an auth code and provider, to the service. Each adapter
' has a synchronous and an asynchronous method that take the same steps.
Imports Prilelia.Lic.Api.Common.Service
Imports Prilelia.Lic.Api.Common.TaskManagement
Imports Prilelia.Licence.Online.Types.Enterprise
Imports Prilelia.Lic.Api.Common.Storage

Namespace Enterprise.Service
''' <summary>
''' The three members are read-only properties over fields set only in the constructor, so they
''' cannot be replaced later.
''' </summary>
Public Class EnterpriseServiceManager
    Private _CheckIn As ISingletonTask
    Public ReadOnly Property CheckIn As ISingletonTask
        Get
            Return _CheckIn
        End Get
    End Property
    Private _CheckInUserList As ISingletonTask(Of List(Of EnterpriseProductDto))
    Public ReadOnly Property CheckInUserList As ISingletonTask(Of List(Of EnterpriseProductDto))
        Get
            Return _CheckInUserList
        End Get
    End Property
    Private _Register As IRegister
    Public ReadOnly Property Register As IRegister
        Get
            Return _Register
        End Get
    End Property

    ''' <summary>
    ''' The arguments are checked in order (checkIn, checkInUserList, register), so the exception
    ''' names the first null one; no field is assigned until all three checks pass.
    ''' </summary>
    Public Sub New(checkIn As ISingletonTask, checkInUserList As ISingletonTask(Of List(Of EnterpriseProductDto)), register As IRegister)
        If checkIn Is Nothing Then
            Throw New ArgumentNullException("checkIn")
        End If

        If checkInUserList Is Nothing Then
            Throw New ArgumentNullException("checkInUserList")
        End If

        If register Is Nothing Then
            Throw New ArgumentNullException("register")
        End If

        _CheckIn = checkIn
        _CheckInUserList = checkInUserList
        _Register = register
    End Sub
End Class

''' <summary>
''' The tuple's Item1 is the product list and Item2 is the check-in request that will carry it.
''' </summary>
Public Class EnterpriseUserListCheckIn
    Implements ICheckIn(Of Tuple(Of List(Of EnterpriseProductDto), EnterpriseCheckInDto))

    Private ReadOnly _svc As PrileliaLicenceService.IPrileliaLicenceService

    Public Sub New(svc As PrileliaLicenceService.IPrileliaLicenceService)
        _svc = svc
    End Sub
    Public Function CheckIn(dto As Tuple(Of List(Of EnterpriseProductDto), EnterpriseCheckInDto)) As PrileliaLicenceService.ActivationResponse Implements ICheckIn(Of Tuple(Of List(Of EnterpriseProductDto), EnterpriseCheckInDto)).CheckIn
        ' This changes the caller's request object, so Item2.UserList still holds the list after
        ' the call; a Nothing tuple fails here with a NullReferenceException before any service
        ' call.
        dto.Item2.UserList = dto.Item1
        Return _svc.CheckInEnServer(dto.Item2)
    End Function

    Public Async Function CheckInAsync(dto As Tuple(Of List(Of EnterpriseProductDto), EnterpriseCheckInDto)) As Task(Of PrileliaLicenceService.ActivationResponse) Implements ICheckIn(Of Tuple(Of List(Of EnterpriseProductDto), EnterpriseCheckInDto)).CheckInAsync
        ' The list is assigned before the await, so the request already holds it when the service
        ' call starts.
        dto.Item2.UserList = dto.Item1
        Return Await _svc.CheckInEnServerAsync(dto.Item2)
    End Function
End Class

''' <summary>
''' The request is forwarded unchanged, and any UserList it carries is whatever the caller set.
''' </summary>
Public Class EnterpriseCheckIn
    Implements ICheckIn(Of EnterpriseCheckInDto)

    Private ReadOnly _svc As PrileliaLicenceService.IPrileliaLicenceService

    Public Sub New(svc As PrileliaLicenceService.IPrileliaLicenceService)
        _svc = svc
    End Sub
    Public Function CheckIn(dto As EnterpriseCheckInDto) As PrileliaLicenceService.ActivationResponse Implements ICheckIn(Of EnterpriseCheckInDto).CheckIn
        Return _svc.CheckInEnServer(dto)
    End Function

    Public Async Function CheckInAsync(dto As EnterpriseCheckInDto) As Task(Of PrileliaLicenceService.ActivationResponse) Implements ICheckIn(Of EnterpriseCheckInDto).CheckInAsync
        Return Await _svc.CheckInEnServerAsync(dto)
    End Function
End Class

''' <summary>
''' The store is held by the instance, but the service arrives with each call; GetDto or GetDtoAsync
''' supplies the dto that CallService or CallServiceAsync then sends.
''' </summary>
Public Class EnterpriseRegisterExtractor
    Implements IRegisterExtractor(Of EnterpriseRegistrationDto)

    Private ReadOnly _regStore As IGetStore(Of EnterpriseRegistrationDto)

    Public Sub New(regStore As IGetStore(Of EnterpriseRegistrationDto))
        _regStore = regStore
    End Sub

    ''' <summary>
    ''' The dto, auth code and provider are passed through unchanged, and the service's response is
    ''' returned as is.
    ''' </summary>
    Public Function CallService(dto As EnterpriseRegistrationDto, svc As PrileliaLicenceService.IPrileliaLicenceService, authCode As String, provider As String) As PrileliaLicenceService.ActivationResponse Implements IRegisterExtractor(Of EnterpriseRegistrationDto).CallService
        Return svc.RegisterEnServer(dto, authCode, provider)
    End Function

    ''' <summary>
    ''' The store is read again on each call, and nothing is cached in this class.
    ''' </summary>
    Public Function GetDto() As EnterpriseRegistrationDto Implements IRegisterExtractor(Of EnterpriseRegistrationDto).GetDto
        Return _regStore.GetItem()
    End Function

    Public Async Function CallServiceAsync(dto As EnterpriseRegistrationDto, svc As PrileliaLicenceService.IPrileliaLicenceService, authCode As String, provider As String) As Task(Of PrileliaLicenceService.ActivationResponse) Implements IRegisterExtractor(Of EnterpriseRegistrationDto).CallServiceAsync
        Return Await svc.RegisterEnServerAsync(dto, authCode, provider)
    End Function

    Public Async Function GetDtoAsync() As Task(Of EnterpriseRegistrationDto) Implements IRegisterExtractor(Of EnterpriseRegistrationDto).GetDtoAsync
        Return Await _regStore.GetItemAsync()
    End Function
End Class
End Namespace
