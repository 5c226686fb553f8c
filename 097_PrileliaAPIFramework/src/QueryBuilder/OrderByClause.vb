Namespace QueryBuilder
''' <summary>
''' Value-type pair of a field name and a sort direction; declared without New, FieldName is
''' Nothing.
''' </summary>
Public Structure OrderByClause
    Public FieldName As String
    Public SortOrder As Enums.Sorting

    ''' <summary>
    ''' The sort order defaults to Ascending.
    ''' </summary>
    Public Sub New(ByVal field As String)
        FieldName = field
        SortOrder = Enums.Sorting.Ascending
    End Sub

    ''' <summary>
    ''' Neither constructor checks the field name, so an empty or Nothing name is stored as given.
    ''' </summary>
    Public Sub New(ByVal field As String, ByVal order As Enums.Sorting)
        FieldName = field
        SortOrder = order
    End Sub
End Structure
End Namespace
