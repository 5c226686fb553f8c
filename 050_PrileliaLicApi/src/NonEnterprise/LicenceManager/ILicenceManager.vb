' Declares the non-enterprise licence manager contract: reading all product licence summaries or
' one, refreshing, adding and removing products, registering and unregistering the device, and
' validating and writing licence XML. Each blocking operation has a Task-returning Async twin,
' except LicenceExists, IsLicenceXmlValid and RefreshBackground. The user and log stores are
' exposed directly as IStore properties.
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Lic.Api.NonEnterprise.LicType
Imports Prilelia.Licence.Online.Types

Namespace NonEnterprise.LicenceManager
Public Interface ILicenceManager
    '### general store ops ###

    Function LicenceExists() As Boolean
    Function GetAllLicences() As ICollection(Of LicenceSummary)
    Function GetAllLicencesAsync() As Task(Of ICollection(Of LicenceSummary))
    Function GetLicence(productCode As String) As LicenceSummary
    Function GetLicenceAsync(productCode As String) As Task(Of LicenceSummary)

    '### refresh ###

    Sub Refresh()
    Function RefreshAsync() As Task
    ''' <summary>
    ''' Unlike the enterprise RefreshBackground, this takes no error handler; RefreshTask below
    ''' exposes a Task for the refresh.
    ''' </summary>
    Sub RefreshBackground()
    ReadOnly Property RefreshTask As Task

    '### products ###

    Sub AddProduct(productCode As String, productName As String)
    Sub RemoveProduct(productCode As String)
    Function AddProductAsync(productCode As String, productName As String) As Task
    Function RemoveProductAsync(productCode As String) As Task

    '### device registration ###

    Sub Register(token As String, provider As String)
    Function RegisterAsync(token As String, provider As String) As Task
    Function GetRegistrationCode() As String
    Function GetRegistrationCodeAsync() As Task(Of String)
    Sub Unregister()
    Function UnregisterAsync() As Task

    '### write licence ###

    Function IsLicenceXmlValid(licenceXml As String) As Boolean
    Sub WriteLicence(licenceXml As String)
    Function WriteLicenceAsync(licenceXml As String) As Task

    '### store ###

    ReadOnly Property UserStore As IStore(Of UserInfo)
    ReadOnly Property LogStore As IStore(Of String)

End Interface
End Namespace
