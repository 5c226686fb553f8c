Namespace QueryBuilder
    Partial Public Class JoinColumn
        ''' <summary>
        ''' Joins on equal columns.
        ''' </summary>
        Public Sub New(ByVal fromColumn As String, ByVal toColumn As String)
            Me.New(fromColumn, toColumn, Enums.Comparison.Equals)
        End Sub
    End Class
End Namespace
