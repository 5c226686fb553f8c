' Builds a count query over a master table filtered by one code, which MasterCodeDAO uses to test
' existence. BuildQuery runs DefineQuery, which adds the main table, any joins, the count and the
' key condition, in that order, before the base builder generates text. Subclasses name the table
' and key column. The table name is resolved through FullTableNameFunc, which must be set first.
Namespace Data
Public MustInherit Class MasterDataExistsQueryBuilderBase
    Inherits SageQueryBuilder

    Public MustOverride ReadOnly Property KeyColumn As String
    Public Property Columns As String()
    Public Sub New()
    End Sub
    Public Sub New(ByVal fullTableNameFunc As Func(Of String, String))
        MyBase.New(fullTableNameFunc)
    End Sub
    Protected MustOverride ReadOnly Property MainTableName As String

    Protected Overridable Function MainTableFullName() As String
        Return FullTableNameFunc.Invoke(MainTableName)
    End Function
    Protected Overridable Sub AddMasterTables()
        Me.SelectFromTable(MainTableFullName)
    End Sub
    Protected Overridable Sub DefineQuery()
        AddMasterTables()
        JoinMasterTables()
        SelectCount()
        AddWhereConditions()
    End Sub
    Public Property SelectCodeValue As String

    Protected Overridable Sub AddWhereConditions()
        AddWhere(KeyColumnWithTable, API.Framework.QueryBuilder.Enums.Comparison.Equals, SelectCodeValue)
    End Sub

    Public Overridable ReadOnly Property KeyColumnWithTable As String
        Get
            Return Me.MainTableFullName + "." + KeyColumn
        End Get
    End Property
    Protected Overridable Sub JoinMasterTables()

    End Sub
    Public Function BuildQuery() As String
        DefineQuery()
        Return MyBase.BuildQuery()
    End Function


End Class
End Namespace
