' Registers with an auth code and a provider string, as a blocking or an awaitable call.
Namespace Common.Service
Public Interface IRegister
  Sub Register(authCode As String, provider As String)

  Function RegisterAsync(authCode As String, provider As String) As Task

End Interface

End Namespace
