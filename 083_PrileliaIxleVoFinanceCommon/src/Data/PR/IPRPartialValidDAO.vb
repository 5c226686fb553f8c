' One existence test over type, project and expense code together.
Namespace Data.PR
    Public Interface IPRPartialValidDAO
        Function Exist(ByVal type As String, ByVal project As String, ByVal expenseCode As String) As Boolean
    End Interface
End Namespace
