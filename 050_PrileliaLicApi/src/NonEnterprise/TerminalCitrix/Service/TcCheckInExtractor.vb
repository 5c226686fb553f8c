' Forwards terminal-server check-in requests for a TCCheckInDto to the licence service, in
' blocking and awaitable forms, and returns the service's ActivationResponse unchanged.
Imports Prilelia.Lic.Api.Common.Service
Imports Prilelia.Lic.Api.PrileliaLicenceService
Imports Prilelia.Licence.Online.Types.TerminalCitrix

Namespace NonEnterprise.TerminalCitrix.Service
Public Class TcCheckInExtractor
    Implements ICheckIn(Of TCCheckInDto)

    ''' <summary>
    ''' Service client supplied by the constructor and used by both check-in methods.
    ''' </summary>
    Private ReadOnly _svc As IPrileliaLicenceService

    Public Sub New(svc As IPrileliaLicenceService)
        Me._svc = svc
    End Sub

    Public Function CheckIn(dto As TCCheckInDto) As ActivationResponse Implements ICheckIn(Of TCCheckInDto).CheckIn
        Return _svc.CheckInTCClient(dto)
    End Function

    Public Async Function CheckInAsync(dto As TCCheckInDto) As Task(Of ActivationResponse) Implements ICheckIn(Of TCCheckInDto).CheckInAsync
        Return Await _svc.CheckInTCClientAsync(dto)
    End Function
End Class
End Namespace
