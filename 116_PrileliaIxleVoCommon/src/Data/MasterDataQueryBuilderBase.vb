' Builds a SELECT query for one master table. Subclasses supply the main table name, the key
' column and the columns to read. BuildQuery runs the definition steps in a fixed order and then
' lets the base builder render the SQL: the main table first, then joins, columns, where
' conditions and, only when requested, an ascending sort on the key column. Joins and where
' conditions are empty hooks that subclasses may fill in.
Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.QueryBuilder
Imports Prilelia.API.Framework.QueryBuilder.Enums
Imports Prilelia.API.Framework.QueryBuilder.SqlHelpers
Imports Prilelia.IxleVo.Common.Data

Namespace Data

    Public MustInherit Class MasterDataQueryBuilderBase
        Inherits SageQueryBuilder

        Protected MustOverride ReadOnly Property MainTableName() As String

        Public MustOverride ReadOnly Property KeyColumn() As String

        Protected MustOverride Sub AddColumns()
        Public Property Columns() As String()


        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal fullTableNameFunc As Func(Of String, String))
            MyBase.New(fullTableNameFunc)
        End Sub

        ''' <summary>
        ''' Passes the bare table name through the base builder's name function, so the FROM clause
        ''' and the sort column refer to the main table in the same full form.
        ''' </summary>
        Protected Overridable Function MainTableFullName() As String
            Return FullTableNameFunc(MainTableName)
        End Function

        Protected Overridable Sub AddMasterTables()
            SelectFromTable(MainTableFullName)
        End Sub

        Protected Overridable Sub DefineQuery(ByVal doAddOrderBy As Boolean)
            AddMasterTables()

            JoinMasterTables()
            AddColumns()
            AddWhereConditions()
            If doAddOrderBy Then
                AddOrderBy()
            End If
        End Sub

        Protected Overridable Sub AddWhereConditions()
        End Sub

        Public Overridable ReadOnly Property KeyColumnWithTable() As String
            Get
                ' For a full table name X and a key column Code this gives X.Code.
                Return MainTableFullName() & "." & KeyColumn
            End Get
        End Property

        Public Overridable Overloads Sub AddOrderBy()
            MyBase.AddOrderBy(KeyColumnWithTable, Sorting.Ascending)
        End Sub

        Protected Overridable Sub JoinMasterTables()
        End Sub

        Public Function BuildQuery() As String
            ' The parameterless overload adds no ORDER BY.
            Return BuildQuery(False)
        End Function

        Public Function BuildQuery(ByVal doAddOrderBy As Boolean) As String
            DefineQuery(doAddOrderBy)
            Return MyBase.BuildQuery()
        End Function

    End Class
End Namespace
