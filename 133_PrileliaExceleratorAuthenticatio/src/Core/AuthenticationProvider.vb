Imports System.Configuration
Imports System.IO
Imports System.ServiceModel
Imports System.ServiceModel.Dispatcher
Imports System.Collections.ObjectModel
Imports Prilelia.Enterprise.Types
Imports Prilelia.Enterprise.Types.Core
Imports Prilelia.Excelerator.Authentication.Interfaces
Imports Prilelia.Excelerator.Configuration
Imports Prilelia.Excelerator.Enterprise.Common
Imports Prilelia.Excelerator.Enterprise.Common.Core
Imports Prilelia.Excelerator.Enterprise.Common.Service.Core
Imports Prilelia.Excelerator.Forms
Imports Prilelia.IP.Types

Namespace Core

    ''' <summary>
    ''' Logs the user in to the central server and out again, and holds what the server authorises:
    ''' the applications (modules) with their addresses, templates and options, and the companies.
    ''' The server is reached at the address of the appSetting EnterpriseServiceUrl; the log-in's
    ''' message inspector sends the token header and keeps the one the server hands back.
    ''' </summary>
    Public Class AuthenticationProvider
        Inherits ChannelBase(Of IAuthenticationServices)
        Implements IAuthenticationProvider, ICompanyListProvider

        ''' <summary>
        ''' Key text that clsAES hashes into its AES key when ChangePassword encrypts both
        ''' passwords.
        ''' </summary>
        Private Const AesKey As String = "YOUR_AES_KEY"

        ''' <summary>
        ''' Starts empty, is replaced by the list the server returns on a successful Login, and is
        ''' emptied again by Logout.
        ''' </summary>
        Private _applications As New List(Of ApplicationDetail)
        Private _allowedCompanies As IList(Of PrileliaCompanyInterface)
        Private _isAuthenticated As Boolean
        Private ReadOnly _ipChannel As IPChannel

        Public Sub New()
            ' The IP channel gets this provider so it can use the same message inspector as the
            ' log-in channel.
            _ipChannel = New IPChannel(Me)
        End Sub

        ''' <summary>
        ''' Must be set before Login: Login puts the credentials header on it, and clears it again
        ''' on a refusal or on logout.
        ''' </summary>
        Public Property MessageHeaderProvider As IMessageHeaderProvider
        Public Property LoginMessageInspector As IClientMessageInspector
        ''' <summary>
        ''' Must be set before DoLogin, which opens the sign-in dialog through it.
        ''' </summary>
        Public Property AuthenticationUIProvider As IAuthenticationUIProvider

        ''' <summary>The central server's address, e.g. http://127.0.0.1:8095/Enterprise.</summary>
        Public Shared ReadOnly Property ServiceUrl As String
            Get
                ' Read from the configuration on every call, so both endpoint addresses follow the
                ' current appSetting.
                Return ConfigurationManager.AppSettings("EnterpriseServiceUrl")
            End Get
        End Property

        Protected Overrides ReadOnly Property EndpointAddress As String
            Get
                Return If(String.IsNullOrWhiteSpace(ServiceUrl), String.Empty, ServiceUrl.TrimEnd("/"c) & "/Authentication")
            End Get
        End Property

        Protected Overrides ReadOnly Property MessageInspector As IClientMessageInspector
            Get
                Return LoginMessageInspector
            End Get
        End Property

        Public ReadOnly Property Applications As List(Of ApplicationDetail) Implements IAuthenticationProvider.Applications
            Get
                Return _applications
            End Get
        End Property

        Public ReadOnly Property IsAuthenticated As Boolean Implements IAuthenticationProvider.IsAuthenticated
            Get
                Return _isAuthenticated
            End Get
        End Property

        ''' <summary>
        ''' Handed to the dialog as its useWindowsAuthenticaton argument.
        ''' </summary>
        Public Property UserNameReadOnly As Boolean Implements IAuthenticationProvider.UserNameReadOnly

        Public ReadOnly Property AllowedCompanies As ReadOnlyCollection(Of PrileliaCompanyInterface) Implements ICompanyListProvider.AllowedCompanies
            Get
                ' Nothing until a log-in has fetched the list; otherwise a read-only view over the
                ' list the server returned.
                Return If(_allowedCompanies Is Nothing, Nothing, New ReadOnlyCollection(Of PrileliaCompanyInterface)(_allowedCompanies))
            End Get
        End Property

        Public Function DoLogin() As Boolean Implements IAuthenticationProvider.DoLogin
            Dim options = New AuthenticationOptionsProvider()
            ' Offers the user name saved in the authentication options, passes no company list,
            ' and gives Login as the handler that receives the dialog's result.
            AuthenticationUIProvider.ShowLogin(UserNameReadOnly, options.GetStringValue(AuthenticationOptionsProvider.UserKey), Nothing, "Description", AddressOf Login)
            ' Reads the flag once ShowLogin has returned. A cancel or a refusal leaves the flag as
            ' it was.
            Return IsAuthenticated
        End Function

        ''' <summary>
        ''' The sign-in dialog's handler: user and password come encrypted. A refusal is shown and
        ''' leaves the user logged out.
        ''' </summary>
        Public Function Login(isCancel As Boolean, userName As String, password As String, company As Object) As Boolean
            If isCancel Then Return False
            ' The credentials header is set before either service call, so both calls carry it.
            MessageHeaderProvider.SetHeader(New WCFSoapHeader With {.UserName = userName, .Password = password})
            Try
                ' The server returns the applications this user may use.
                _applications = GetChannel().Login()
                ' Goes through the IP channel, which shares the log-in's inspector, so this call
                ' carries the same header as the log-in.
                _allowedCompanies = _ipChannel.GetChannel().GetAllowedCompanyList()
            Catch ex As FaultException(Of ServiceFault)
                ' On a service fault, the credentials header is cleared and both channels are
                ' reset before the message is shown. Only FaultException(Of ServiceFault) is
                ' caught here; other exceptions reach the caller.
                MessageHeaderProvider.SetHeader(Nothing)
                ResetChannel()
                _ipChannel.ResetChannel()
                CustomMessage.ShowMessage(ex.Detail.Message, "Login", MessageBoxIcon.Exclamation)
                Return False
            End Try
            Dim selected = TryCast(company, PrileliaCompanyInterface)
            ' With no company chosen, or one that is not a PrileliaCompanyInterface, the first
            ' allowed company is used. For example, allowed companies A and B with company Nothing
            ' select A.
            If selected Is Nothing AndAlso _allowedCompanies.Count > 0 Then selected = _allowedCompanies(0)
            ' With no allowed companies, CurrentCompany is set to an empty string.
            MessageHeaderProvider.GetHeader().CurrentCompany = If(selected Is Nothing, String.Empty, selected.Company)
            ' The user counts as logged in only after both server calls have succeeded.
            _isAuthenticated = True
            Return True
        End Function

        Public Sub Logout() Implements IAuthenticationProvider.Logout
            ' Does nothing, and makes no server call, when no one is logged in.
            If Not _isAuthenticated Then Return
            Try
                GetChannel().Logout()
            Finally
                _isAuthenticated = False
                _applications = New List(Of ApplicationDetail)
                MessageHeaderProvider.SetHeader(Nothing)
            End Try
        End Sub

        Public Function ChangePassword(oldPassword As String, newPassword As String) As Boolean Implements IAuthenticationProvider.ChangePassword
            ' StringEncrypt puts a fresh random IV in front of each result, so the same password
            ' encrypts differently on each call.
            Dim crypt = New clsAES With {.Key = AesKey}
            Try
                ' Returns the server's answer. A service fault is shown to the user and reported
                ' as False.
                Return GetChannel().ChangePassword(crypt.StringEncrypt(oldPassword), crypt.StringEncrypt(newPassword))
            Catch ex As FaultException(Of ServiceFault)
                CustomMessage.ShowMessage(ex.Detail.Message, "Change password", MessageBoxIcon.Exclamation)
                Return False
            End Try
        End Function

        Public Function GetOptionSettings(applicationDetails As List(Of ApplicationDetail)) As List(Of ApplicationDetail) Implements IAuthenticationProvider.GetOptionSettings
            Return GetChannel().GetOptionSettings(applicationDetails)
        End Function

        ''' <summary>
        ''' A server template is fetched into the temporary folder; a local one is taken from the
        ''' application's TemplatePath option. Returns the workbook's path.
        ''' </summary>
        Public Function OpenTemplate(application As ApplicationDetail, fileName As String) As String Implements IAuthenticationProvider.OpenTemplate
            ' Without an ApplicationTemplate, or with UseServerTemplate off, the path is built
            ' from the application's TemplatePath option and fileName. No file is fetched or
            ' checked.
            If application.ApplicationTemplate Is Nothing OrElse Not application.ApplicationTemplate.UseServerTemplate Then
                Return Path.Combine(OptionConfigurationUtility.GetApplicationOptions(application.Name).TemplatePath.KeyValue, fileName)
            End If
            ' Each application gets its own folder under the user's temporary path.
            Dim folder = Path.Combine(Path.GetTempPath(), "PrileliaTemplates", application.Name)
            ' CreateDirectory does nothing when the folder already exists, so repeated opens are
            ' fine.
            Directory.CreateDirectory(folder)
            ' Only the file-name part is kept locally: "Sub\Book.xlsx" is written as Book.xlsx in
            ' the folder. The server still receives the full fileName.
            Dim filePath = Path.Combine(folder, Path.GetFileName(fileName))
            ' Any earlier copy of the template is overwritten with the bytes the server returns.
            File.WriteAllBytes(filePath, GetChannel().GetTemplate(application.Name, fileName))
            Return filePath
        End Function

        ''' <summary>
        ''' The server's IP service for the logged-in user, beside the log-in service.
        ''' </summary>
        Private Class IPChannel
            Inherits ChannelBase(Of IIPServices)

            Private ReadOnly _owner As AuthenticationProvider

            Public Sub New(owner As AuthenticationProvider)
                _owner = owner
            End Sub

            Protected Overrides ReadOnly Property EndpointAddress As String
                Get
                    ' The same base address as the owner's, ending in /IPServices instead of
                    ' /Authentication.
                    Return If(String.IsNullOrWhiteSpace(ServiceUrl), String.Empty, ServiceUrl.TrimEnd("/"c) & "/IPServices")
                End Get
            End Property

            Protected Overrides ReadOnly Property MessageInspector As IClientMessageInspector
                Get
                    ' Uses the owner's inspector, so the IP service gets the same token handling
                    ' as the log-in.
                    Return _owner.LoginMessageInspector
                End Get
            End Property
        End Class

    End Class

End Namespace
