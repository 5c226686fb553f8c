Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Types.Licence
Imports Prilelia.DTO.Base

''' <summary>
''' The service contract every business API fills in (Save and Validate), the licence service it
''' creates, and the licence data kept from the last licence check.
''' </summary>
Partial Public MustInherit Class BusinessAPI

    ''' <summary>
    ''' {0} is the product code and {1} the allowed number of lines.
    ''' </summary>
    Private Const DemoLicenceMessage As String = "{0} Error: Demo licences are limited to a maximum of {1} lines"

    ''' <summary>
    ''' Licence data stored by the last CheckLicence call.
    ''' </summary>
    Protected _licenceDataDTO As LicenceDataDTO

    Private _licenceService As Licence.LicenceService

    ''' <summary>
    ''' Creates the licence service that holds this API's product codes.
    ''' </summary>
    Protected MustOverride Function LicenceServiceFactory() As Licence.LicenceService

    Public MustOverride Function Save(ByVal batchDTO As MainBusinessDTO) As MainBusinessDTO Implements IBusinessAPI.Save

    Public MustOverride Function Validate(ByVal batchDTO As MainBusinessDTO) As IList(Of ErrorMessageDTO) Implements IBusinessAPI.Validate

    ''' <summary>
    ''' Validates and returns the DTO itself, with the errors found in its ErrorList.
    ''' </summary>
    Public Overridable Function ValidateServer(ByVal batchDTO As MainBusinessDTO) As MainBusinessDTO Implements IBusinessAPI.ValidateServer
        batchDTO.ErrorList = Validate(batchDTO).ToList()
        Return batchDTO
    End Function

End Class
