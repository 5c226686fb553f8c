' Backs the registration screens by joining the licence manager, the offline activation model and
' a login form. Login-form events are re-raised as this model's own events, so the UI subscribes
' here and never to the form. User info is stored in and read from the manager's user store.
' Registration runs through FetchLicence, which turns failures into a message string. Showing
' licences is left to a caller-supplied LaunchSummary delegate.
Imports Prilelia.Lic.UI.Standard.Types
Imports Prilelia.Lic.Api.NonEnterprise.LicenceManager
Imports Prilelia.Licence.Online.Types
Imports Prilelia.Lic.UI.Common.Logic

Public Class RegistrationModel
    Implements IRegistrationModel

    Private ReadOnly _loginFrm As ILoginForm

    Public Event GotAuthToken(authToken As String, tenant As String, reason As Exception) Implements IRegistrationModel.GotAuthToken

    Sub New(licManager As ILicenceManager, offlineActivationModel As IOfflineActivationModel, loginFrm As ILoginForm)
        ' Assigns the backing field of the read-only OfflineActivationModel auto-property, which
        ' can only be set here.
        _OfflineActivationModel = offlineActivationModel
        _loginFrm = loginFrm
        _licManager = licManager
        ' Each handler relays the form's arguments unchanged, so a failed login still arrives as
        ' GotAuthToken with its exception in reason.
        AddHandler loginFrm.AuthCodeObtained, Sub(t, p, e) RaiseEvent GotAuthToken(t, p, e)
        AddHandler loginFrm.UseAlternateMethod, Sub() RaiseEvent UseAlternativeMethod()
    End Sub

    Private ReadOnly _licManager As ILicenceManager

    Public Sub SaveUserInfo(info As UserInfo) Implements IRegistrationModel.SaveUserInfo
        _licManager.UserStore.SetItem(info)
    End Sub

    Public Function GetUserInfo() As UserInfo Implements IRegistrationModel.GetUserInfo
        Return _licManager.UserStore.GetItem
    End Function

    Public Property LaunchSummary As Func(Of Boolean) Implements IRegistrationModel.LaunchSummary
    Public ReadOnly Property OfflineActivationModel As IOfflineActivationModel Implements IRegistrationModel.OfflineActivationModel

    ''' <summary>
    ''' LaunchSummary must be assigned before this call; if it is Nothing, Invoke throws
    ''' NullReferenceException.
    ''' </summary>
    Public Function ViewLicences() As Boolean Implements IRegistrationModel.ViewLicences
        Return LaunchSummary.Invoke
    End Function

    Public Sub ShowLoginForm() Implements IRegistrationModel.ShowLoginForm
        _loginFrm.ShowLoginForm()
    End Sub

    Public Event UseAlternativeMethod() Implements IRegistrationModel.UseAlternativeMethod

    Public Function ProcessAuthenticationCode(authenticatedUrl As String) As Boolean Implements IRegistrationModel.ProcessAuthenticationCode
        Return _loginFrm.ProcessAuthenticationCode(authenticatedUrl)
    End Function

    ''' <summary>
    ''' Returns Nothing on success and a readable error message on failure, never licence text, so
    ''' callers test for Nothing. Any exception from RegisterAsync is caught, and its Message is
    ''' added after two line breaks.
    ''' </summary>
    Public Async Function FetchLicence(token As String, provider As String) As Task(Of String) Implements IRegistrationModel.FetchLicence
        Try
            Await _licManager.RegisterAsync(token, provider)
            Return Nothing
        Catch ex As Exception
            Return "Error registering this computer, contact your IT administrator or Prilelia." & Environment.NewLine & Environment.NewLine & "Details: " & ex.Message
        End Try
    End Function
End Class
