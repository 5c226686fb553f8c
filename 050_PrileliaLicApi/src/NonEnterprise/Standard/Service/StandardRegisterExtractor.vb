' Supplies a standard registration request and sends it to the licence service. The DTO comes from
' the injected store, while the service, auth code and provider arrive with each call. Fetching
' the DTO never contacts the service, and CallService sends whatever DTO it is given, which need
' not be the stored one.
Imports System.Threading.Tasks
Imports Prilelia.Lic.Api.PrileliaLicenceService
Imports Prilelia.Lic.Api.Common.Service
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Licence.Online.Types.Standard

Namespace NonEnterprise.Standard.Service
    Public Class StandardRegisterExtractor
        Implements IRegisterExtractor(Of StandardRegistrationDto)

        Private ReadOnly _dtoStore As IGetStore(Of StandardRegistrationDto)

        Public Sub New(dtoStore As IGetStore(Of StandardRegistrationDto))
            _dtoStore = dtoStore
        End Sub
        ''' <summary>
        ''' The service is a parameter rather than a field, so one extractor can register against
        ''' whichever service instance the caller supplies.
        ''' </summary>
        Public Function CallService(dto As StandardRegistrationDto, svc As IPrileliaLicenceService, authCode As String, provider As String) As ActivationResponse Implements IRegisterExtractor(Of StandardRegistrationDto).CallService
            Return svc.RegisterStandard(dto, authCode, provider)
        End Function

        Public Function GetDto() As StandardRegistrationDto Implements IRegisterExtractor(Of StandardRegistrationDto).GetDto
            Return _dtoStore.GetItem()
        End Function

        ''' <summary>
        ''' Returns the store's task directly instead of awaiting it, so no extra async wrapper is
        ''' added.
        ''' </summary>
        Public Function GetDtoAsync() As Task(Of StandardRegistrationDto) Implements IRegisterExtractor(Of StandardRegistrationDto).GetDtoAsync
            Return _dtoStore.GetItemAsync()
        End Function

        Public Async Function CallServiceAsync(dto As StandardRegistrationDto, svc As IPrileliaLicenceService, authCode As String, provider As String) As Task(Of ActivationResponse) Implements IRegisterExtractor(Of StandardRegistrationDto).CallServiceAsync
            Return Await svc.RegisterStandardAsync(dto, authCode, provider)
        End Function

    End Class
End Namespace
