Imports System.Net
Imports Prilelia.Lic.UI.Common.Logic
Imports Prilelia.LicenceService.StandIn
Imports Xunit

Namespace LicUICommonLogic

    ''' <summary>
    ''' The registration wizard's browser sign-in: the address the browser is sent back to
    ''' carries the sign-in code, or the reason it was refused.
    ''' </summary>
    Public Class LoginFormTests

        <Fact>
        Public Sub TheRefusedSignInReachesTheWizardAsAnOAuthError()
            Dim service = LicenceServiceStandIn.ForThisProcess()
            Dim form As New LoginForm(service.SignInUrl)
            Dim raised As Boolean
            AddHandler form.AuthCodeObtained, Sub(code, provider, ex) raised = True

            ' What the browser does with the sign-in page: it follows the page back to the wizard.
            Dim state = Uri.EscapeDataString("{""prileliaRedirect"":""http://127.0.0.1:8123/wizard/""}")
            Dim request = DirectCast(WebRequest.Create(service.SignInUrl & state), HttpWebRequest)
            request.AllowAutoRedirect = False
            Dim returnAddress As String
            Using response = request.GetResponse()
                returnAddress = response.Headers("Location")
            End Using

            Dim refused = Assert.Throws(Of Exception)(Function() form.ProcessAuthenticationCode(returnAddress))
            Assert.Equal("OAuth Error: access_denied", refused.Message)
            Assert.False(raised)
        End Sub

        <Fact>
        Public Sub AReturnAddressWithACodeGivesTheCodeAndProvider()
            Dim form As New LoginForm("https://127.0.0.1/oauth/redirectout2.html?state=")
            Dim got As String = Nothing
            AddHandler form.AuthCodeObtained, Sub(code, provider, ex) got = code & "|" & provider & "|" & If(ex Is Nothing, "", ex.Message)

            Assert.True(form.ProcessAuthenticationCode("http://127.0.0.1:8123/wizard/?code=c0de&provider=google&error=ignored"))
            Assert.Equal("c0de|google|", got)

            Dim refused = Assert.Throws(Of Exception)(Function() form.ProcessAuthenticationCode("http://127.0.0.1:8123/wizard/?provider=google"))
            Assert.Equal("Error parsing url", refused.Message)
        End Sub

    End Class

End Namespace
