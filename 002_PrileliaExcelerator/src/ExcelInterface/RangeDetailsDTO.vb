' Holds a range's address together with its row count.
Namespace Prilelia.Excelerator.ExcelInterface
Public Class RangeDetailsDTO

    Public Property Address As String
    Public Property RowCount As Integer

End Class
End Namespace
