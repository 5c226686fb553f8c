''' <summary>
''' Tells whether an optional project (a "CODDAnnnn" system key) is installed.
''' </summary>
Public Interface IProjectProvider
    Function GetProject(project As String) As Boolean
End Interface
