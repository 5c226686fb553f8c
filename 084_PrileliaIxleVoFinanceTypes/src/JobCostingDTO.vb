''' <summary>
''' A job code and an expense code, paired with a kind string.
''' </summary>
Public Class JobCostingDTO
    Public Property JobCode As String
    Public Property ExpenseCode As String
    Public Property Kind As String
End Class
