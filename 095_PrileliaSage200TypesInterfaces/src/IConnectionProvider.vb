''' <summary>
''' Opens the connection to Sage 200 before a call that needs it.
''' </summary>
Public Interface IConnectionProvider

    Sub OpenConnection()

End Interface
