Imports System.Diagnostics
Imports System.IO
Imports System.ServiceModel
Imports Prilelia.Enterprise.Types.Core
Imports Prilelia.Excelerator.Authentication
Imports Prilelia.Excelerator.Authentication.Core
Imports Prilelia.Excelerator.Enterprise.Common.Service.Core
Imports Xunit

Namespace Authentication

    ''' <summary>
    ''' The one EnterpriseServerFixture instance, with its server process and data file, serves
    ''' every test in this class, so a password changed by one test stays changed for the tests that
    ''' run after it.
    ''' </summary>
    Public Class EnterpriseLoginTests
        Implements IClassFixture(Of EnterpriseServerFixture)

        Private ReadOnly _fixture As EnterpriseServerFixture

        ''' <summary>
        ''' xUnit builds this class again for each test and hands every instance the same fixture.
        ''' </summary>
        Public Sub New(fixture As EnterpriseServerFixture)
            _fixture = fixture
        End Sub

        ''' <summary>The provider as the Enterprise container joins it.</summary>
        Private Shared Function NewProvider() As AuthenticationProvider
            ' The provider and its login message inspector both hold this one header provider, so
            ' whatever header either one sets, the other reads.
            Dim headers = New MessageHeaderProvider()
            Return New AuthenticationProvider() With {
                .MessageHeaderProvider = headers,
                .LoginMessageInspector = New MessageInspector() With {.MessageHeaderProvider = headers}}
        End Function

        ''' <summary>The sign-in dialog hands the handler the credentials encrypted.</summary>
        Private Shared Function LogIn(provider As AuthenticationProvider, user As String, password As String) As Boolean
            ' The user name and password are encrypted separately with the same key that the
            ' hand-built headers in these tests use.
            Dim crypt = New clsAES With {.Key = "YOUR_AES_KEY"}
            ' Returns whatever the provider's Login reports. The tests treat True as a signed-in
            ' session.
            Return provider.Login(False, crypt.StringEncrypt(user), crypt.StringEncrypt(password), Nothing)
        End Function

        <Fact>
        Public Sub LogInGivesOnlyTheRolesApplicationsAndCompanies()
            Dim provider = NewProvider()
            ' Another test signs this user in as "CLERK", so between them the tests expect the
            ' user name to match in either case.
            Assert.True(LogIn(provider, "clerk", "clerk"))
            Assert.True(provider.IsAuthenticated)
            ' The clerk gets exactly one application, and its endpoint is the one the server on
            ' port 8096 lists for it.
            Assert.Equal({"POReceipts"}, provider.Applications.Select(Function(a) a.Name).ToArray())
            Assert.Equal("http://127.0.0.1:8096/Enterprise/POReceipts", provider.Applications(0).ServiceDetails.Endpoint)
            Assert.Equal({"DEMO"}, provider.AllowedCompanies.Select(Function(c) c.Company).ToArray())
            ' After sign-in, the header holds the session token, and the current company is the
            ' one company the user may use.
            Dim header = provider.MessageHeaderProvider.GetHeader()
            Assert.False(String.IsNullOrEmpty(header.Token))
            Assert.Equal("DEMO", header.CurrentCompany)
            ' Ends the session on the server so that this token is dropped.
            provider.Logout()
        End Sub

        <Fact>
        Public Sub AWrongPasswordIsRefusedWithAFault()
            Dim provider = NewProvider()
            Dim crypt = New clsAES With {.Key = "YOUR_AES_KEY"}
            ' Builds the header itself and calls the channel's Login directly, so the server's
            ' fault reaches the test rather than a Boolean result.
            provider.MessageHeaderProvider.SetHeader(New WCFSoapHeader With {.UserName = crypt.StringEncrypt("MANAGER"), .Password = crypt.StringEncrypt("wrong")})
            Dim fault = Assert.Throws(Of FaultException(Of ServiceFault))(Function() provider.GetChannel().Login())
            Assert.Contains("not correct", fault.Detail.Message)
            ' A refused channel login leaves the provider signed out.
            Assert.False(provider.IsAuthenticated)
        End Sub

        <Fact>
        Public Sub TheOptionSettingsAndServerTemplatesComeFromTheServer()
            Dim provider = NewProvider()
            Assert.True(LogIn(provider, "MANAGER", "manager"))
            ' Returns an entry for each signed-in application. An application without options,
            ' such as Stock here, has Nothing rather than an empty list.
            Dim options = provider.GetOptionSettings(provider.Applications)
            Dim receipts = options.Single(Function(a) a.Name = "POReceipts")
            Assert.Equal("True", receipts.ApplicationOptions.Single(Function(o) o.Key = "LoadOrderOnEntry").Value)
            Assert.Null(options.Single(Function(a) a.Name = "Stock").ApplicationOptions)

            Dim app = provider.Applications.Single(Function(a) a.Name = "POReceipts")
            Assert.Equal({"Receipts.xlsx"}, app.ApplicationTemplate.Templates.Select(Function(t) t.FileName).ToArray())
            ' OpenTemplate returns the path of a local file that holds the server's template, and
            ' the test reads its text.
            Dim path = provider.OpenTemplate(app, "Receipts.xlsx")
            Assert.StartsWith("excel-stand-in-workbook", File.ReadAllText(path))
            provider.Logout()
        End Sub

        <Fact>
        Public Sub AChangedPasswordIsTheOneThatLogsInNext()
            Dim provider = NewProvider()
            Assert.True(LogIn(provider, "MANAGER", "manager"))
            ' ChangePassword takes the old password first and then the new one.
            Assert.True(provider.ChangePassword("manager", "secret"))
            provider.Logout()
            Dim crypt = New clsAES With {.Key = "YOUR_AES_KEY"}
            ' After logout the old password is sent the way the sign-in dialog would send it, and
            ' the server must refuse it with a fault.
            provider.MessageHeaderProvider.SetHeader(New WCFSoapHeader With {.UserName = crypt.StringEncrypt("MANAGER"), .Password = crypt.StringEncrypt("manager")})
            Assert.Throws(Of FaultException(Of ServiceFault))(Function() provider.GetChannel().Login())
            Assert.True(LogIn(NewProvider(), "MANAGER", "secret"))
            ' The new password was written to the fixture's copy of the data file as a quoted JSON
            ' string.
            Assert.Contains("""secret""", File.ReadAllText(_fixture.DataFile))
        End Sub

        <Fact>
        Public Sub AfterLogoutTheTokenIsNoLongerAccepted()
            Dim provider = NewProvider()
            Assert.True(LogIn(provider, "CLERK", "clerk"))
            ' The token is read before logout, which clears the provider's signed-in state.
            Dim token = provider.MessageHeaderProvider.GetHeader().Token
            provider.Logout()
            Assert.False(provider.IsAuthenticated)
            ' This header carries only the stale token, with no user name or password, so the
            ' server can judge the token alone.
            provider.MessageHeaderProvider.SetHeader(New WCFSoapHeader With {.Token = token})
            ' Even an empty application list needs a server call, and the server faults on the
            ' stale token.
            Assert.Throws(Of FaultException(Of ServiceFault))(Function() provider.GetOptionSettings(New List(Of ApplicationDetail)))
        End Sub

    End Class

End Namespace
