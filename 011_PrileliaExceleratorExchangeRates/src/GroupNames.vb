''' <summary>
''' Holds one shared group-name constant, whose value is the text Detail.
''' </summary>
Public Module GroupNames
    Public Const Detail As String = "Detail"
End Module
