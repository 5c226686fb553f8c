' Gets a DTO of type TDto, blocking or awaitable, then sends it with an auth code and provider
' through the IPrileliaLicenceService it is handed, returning the ActivationResponse.
Imports Prilelia.Lic.Api.PrileliaLicenceService

Namespace Common.Service

Public Interface IRegisterExtractor(Of TDto)

  Function GetDto() As TDto
  Function GetDtoAsync() As Task(Of TDto)

  Function CallService(dto As TDto, svc As IPrileliaLicenceService, authCode As String, provider As String) As ActivationResponse
  Function CallServiceAsync(dto As TDto, svc As IPrileliaLicenceService, authCode As String, provider As String) As Task(Of ActivationResponse)
End Interface
End Namespace
