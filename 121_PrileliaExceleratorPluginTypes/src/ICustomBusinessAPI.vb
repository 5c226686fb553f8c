''' <summary>
''' Exposes one read-write BusinessAPI, typed as Object so any implementation can be stored.
''' </summary>
Public Interface ICustomBusinessAPI
    Property BusinessAPI() As Object
End Interface
