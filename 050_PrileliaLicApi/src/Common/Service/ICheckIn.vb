' Sends a check-in DTO of type TDto and returns the service's ActivationResponse, either blocking
' or through a Task.
Imports Prilelia.Lic.Api.PrileliaLicenceService

Namespace Common.Service
Public Interface ICheckIn(Of TDto)
  Function CheckInAsync(dto As TDto) As Task(Of ActivationResponse)

  Function CheckIn(dto As TDto) As ActivationResponse
End Interface
End Namespace
