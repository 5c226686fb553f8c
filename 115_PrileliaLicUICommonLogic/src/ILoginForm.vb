''' <summary>
''' Contract for a sign-in window that reports an authorization code and provider.
''' </summary>
Public Interface ILoginForm
    Sub ShowLoginForm()
    Event AuthCodeObtained(authCode As String, provider As String, ex As Exception)
    Event UseAlternateMethod()
    Function ProcessAuthenticationCode(code As String) As Boolean
End Interface
