' Plain holder for project and expense attributes plus a GlCode. It has no data contract
' attributes and no initial values, so every property starts as Nothing.
Namespace PR
    Public Class PRGLCodeDTO
        Public Property IntegrationCode() As String
        Public Property ProjectCode() As String
        Public Property ProjectStatus() As String
        Public Property ProjectType() As String
        Public Property ProjectAnalysis() As String
        Public Property ProjectCostCentre() As String
        Public Property ExpenseGroup() As String
        Public Property ExpenseType() As String
        Public Property ExpenseCode() As String
        Public Property ExpenseAnalysis() As String
        Public Property GlCode() As String
    End Class
End Namespace
