' Data access for code types keyed by a single kind string, offering a fetch and an existence
' check.
Namespace CE
Public Interface ICECenatypeDAO

    Function GetData(kind As String) As CeCenatypeDTO

    Function Exist(kind As String) As Boolean

End Interface
End Namespace
