' Declares the enterprise licence manager contract: reading the stored activation and per-product
' summaries, listing assigned modules and licence errors, registering with a token and provider,
' refreshing, clearing a cache, handling user lists and writing licence XML. Most operations come
' as a blocking member plus a Task-returning Async twin with the same parameters, so implementers
' must keep both in step.
Imports Prilelia.Lic.Api.Enterprise
Imports Prilelia.Licence.Online.Types
Imports Prilelia.Licence.Online.Types.Enterprise

Namespace Enterprise.LicenceManager
Public Interface IEnterpriseLicenceManager

    '### general store ops ###

    Function LicenceExists() As Boolean
    Function GetLicence() As EnterpriseActivationDto
    Function GetLicenceAsync() As Task(Of EnterpriseActivationDto)

    '### product store ops ###

    Function GetLicence(productCode As String, userIdentifier As String) As EnterpriseLicenceSummary
    Function GetLicenceAsync(productCode As String, userIdentifier As String) As Task(Of EnterpriseLicenceSummary)

    Function GetLicence(productCode As String) As EnterpriseLicenceSummary
    Function GetLicenceAsync(productCode As String) As Task(Of EnterpriseLicenceSummary)

    '### assigned modules ###

    Function GetAssignedModules(userIdentifier As String) As List(Of String)
    Function GetAssignedModulesAsync(userIdentifier As String) As Task(Of List(Of String))

    '### licence errors ###

    Function GetLicenceErrors() As List(Of String)
    Function GetLicenceErrorsAsync() As Task(Of List(Of String))

    '### registration ###

    Sub Register(token As String, provider As String)
    Function RegisterAsync(token As String, provider As String) As Task
    Function GetRegistrationCode() As String
    Function GetRegistrationCodeAsync() As Task(Of String)

    '### refresh ###

    Sub Refresh()
    Function RefreshAsync() As Task
    ReadOnly Property ExistingRefreshTask As Task
    ''' <summary>
    ''' The optional handler takes an AggregateException, the exception type a faulted Task carries,
    ''' so a refresh that nobody awaits can still report its failure; the handler defaults to
    ''' Nothing.
    ''' </summary>
    Sub RefreshBackground(Optional errHandler As Action(Of AggregateException) = Nothing)

    '### cache ###

    Sub ClearCache()

    '### user list ###

    Function GetUserListCode(userList As List(Of EnterpriseProductDto)) As String
    ''' <summary>
    ''' Returns validation messages as a list of strings, while SubmitUserList returns nothing.
    ''' </summary>
    Function ValidateUserList(userList As List(Of EnterpriseProductDto)) As List(Of String)
    Function ValidateUserListAsync(userList As List(Of EnterpriseProductDto)) As Task(Of List(Of String))
    Sub SubmitUserList(userList As List(Of EnterpriseProductDto))
    Function SubmitUserListAsync(userList As List(Of EnterpriseProductDto)) As Task

    '### write licence ###

    Function IsLicenceXmlValid(licenceXml As String) As Boolean
    Sub WriteLicence(licenceXml As String)

End Interface
End Namespace
