' Supplies registration data for a terminal-server registration and sends it to the licence
' service. The dto comes from the injected store through GetDto or GetDtoAsync. CallService and
' CallServiceAsync take a dto, an auth code and a provider, plus the service client, on each call.
' Only the store is kept as state.
Imports Prilelia.Lic.Api.Common.Service
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Lic.Api.PrileliaLicenceService
Imports Prilelia.Licence.Online.Types.TerminalCitrix

Namespace NonEnterprise.TerminalCitrix.Service
Public Class TcRegisterExtractor
    Implements IRegisterExtractor(Of TCRegistrationDto)

    Private ReadOnly _tcRegDtoStore As IGetStore(Of TCRegistrationDto)

    Public Sub New(tcRegDtoStore As IGetStore(Of TCRegistrationDto))
        Me._tcRegDtoStore = tcRegDtoStore
    End Sub

    ''' <summary>
    ''' The service is passed in on each call rather than injected, and its response is returned as
    ''' is.
    ''' </summary>
    Public Function CallService(dto As TCRegistrationDto, svc As IPrileliaLicenceService, authCode As String, provider As String) As ActivationResponse Implements IRegisterExtractor(Of TCRegistrationDto).CallService
        Return svc.RegisterTCServerNew(dto, authCode, provider)
    End Function

    Public Function GetDto() As TCRegistrationDto Implements IRegisterExtractor(Of TCRegistrationDto).GetDto
        Return Me._tcRegDtoStore.GetItem()
    End Function

    Public Async Function CallServiceAsync(dto As TCRegistrationDto, svc As IPrileliaLicenceService, authCode As String, provider As String) As Task(Of PrileliaLicenceService.ActivationResponse) Implements IRegisterExtractor(Of TCRegistrationDto).CallServiceAsync
        Return Await svc.RegisterTCServerNewAsync(dto, authCode, provider)
    End Function

    Public Async Function GetDtoAsync() As Task(Of TCRegistrationDto) Implements IRegisterExtractor(Of TCRegistrationDto).GetDtoAsync
        Return Await Me._tcRegDtoStore.GetItemAsync()
    End Function
End Class
End Namespace
