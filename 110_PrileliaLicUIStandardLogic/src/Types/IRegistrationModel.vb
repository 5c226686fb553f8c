Imports Prilelia.Licence.Online.Types

Namespace Global.Prilelia.Lic.UI.Standard.Types
''' <summary>
''' What the registration wizard asks of the licence: the user's details, the browser sign-in
''' and the online registration, with offline activation as the alternative.
''' </summary>
Public Interface IRegistrationModel
    ''' <summary>
    ''' Raised when the sign-in ends: with the code and provider, or with the reason it failed.
    ''' </summary>
    Event GotAuthToken(authToken As String, tenant As String, reason As Exception)
    ''' <summary>
    ''' Raised when the browser sign-in can't be used on this machine.
    ''' </summary>
    Event UseAlternativeMethod()
    Property LaunchSummary As Func(Of Boolean)
    ReadOnly Property OfflineActivationModel As IOfflineActivationModel
    Function GetUserInfo() As UserInfo
    Sub SaveUserInfo(info As UserInfo)
    Sub ShowLoginForm()
    Function ProcessAuthenticationCode(authenticatedUrl As String) As Boolean
    Function FetchLicence(token As String, provider As String) As Task(Of String)
    Function ViewLicences() As Boolean
End Interface
End Namespace
