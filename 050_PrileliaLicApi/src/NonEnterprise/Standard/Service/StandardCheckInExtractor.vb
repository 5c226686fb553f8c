' Forwards standard-licence check-in requests to the licence service and returns its activation
' response unchanged; the async variant awaits the service's async call.
Imports System.Threading.Tasks
Imports Prilelia.Lic.Api.PrileliaLicenceService
Imports Prilelia.Lic.Api.Common.Service
Imports Prilelia.Licence.Online.Types.Standard

Namespace NonEnterprise.Standard.Service
    Public Class StandardCheckInExtractor
        Implements ICheckIn(Of StandardCheckInDto)

        Private ReadOnly _svc As IPrileliaLicenceService

        ''' <summary>
        ''' The service is stored without a Nothing check, so a missing service fails only when a
        ''' check-in method runs.
        ''' </summary>
        Public Sub New(svc As IPrileliaLicenceService)
            _svc = svc
        End Sub

        Public Function CheckIn(dto As StandardCheckInDto) As ActivationResponse Implements ICheckIn(Of StandardCheckInDto).CheckIn
            Return _svc.CheckInStandard(dto)
        End Function

        Public Async Function CheckInAsync(dto As StandardCheckInDto) As Task(Of ActivationResponse) Implements ICheckIn(Of StandardCheckInDto).CheckInAsync
            Return Await _svc.CheckInStandardAsync(dto)
        End Function

    End Class
End Namespace
