' Returns a licence folder location as a string for callers to use.
Namespace Core
Public Interface ILicenceFolderProvider
    Function GetLicenceFolder() As String
End Interface
End Namespace
