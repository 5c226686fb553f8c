' Base query builder for purchase order reads over poheadm and podetm, with both table names
' resolved through FullTableNameFunc. BuildQuery runs Build in a fixed order: source table, inner
' join on order_no, columns, selections, then an ascending order_no sort. It then hands off to the
' base class for the SQL text. Subclasses change the result by overriding Build, AddColumns or
' AddSelections, and callers set Columns, LineTypes and LimitToSupplier before BuildQuery.
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.API.Framework.Data
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Types.Enums
Imports Prilelia.API.Framework.QueryBuilder


Public Class POOrderQueryBuilder
    Inherits SageQueryBuilder

    Public Enum POOrderQueryTable
        POHeadTable
        PODetTable
    End Enum


    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(fullTableNameFunc As Func(Of String, String))
        MyBase.New(fullTableNameFunc)
    End Sub

    ''' <summary>
    ''' Chains to the single-argument constructor so the table name function is in place before the
    ''' filter properties are stored.
    ''' </summary>
    Public Sub New(fullTableNameFunc As Func(Of String, String), lineTypes As String(), limitToSupplier As String)
        Me.New(fullTableNameFunc)
        Me.LineTypes = lineTypes
        Me.LimitToSupplier = limitToSupplier
    End Sub

    Public Property Columns As String()
    Public Property LimitToSupplier As String

    Public Property LineTypes As String()

    Public ReadOnly Property POHead As Object
        Get
            Return Me.FullTableNameFunc.Invoke("poheadm")
        End Get
    End Property

    Public ReadOnly Property PODet As Object
        Get
            Return Me.FullTableNameFunc.Invoke("podetm")
        End Get
    End Property

    Public Overloads Sub AddWhere(table As POOrderQueryTable, field As String, compareValue As Object)

        Me.AddWhere(FullField(table, field), compareValue)

    End Sub

    Public Overloads Sub AddWhere(table As POOrderQueryTable, field As String, [operator] As QueryBuilder.Enums.Comparison, compareValue As Object)

        Me.AddWhere(FullField(table, field), [operator], compareValue)

    End Sub

    ''' <summary>
    ''' Prefixes a column with its resolved table name: POHeadTable with order_no gives the poheadm
    ''' full name, a dot, then order_no.
    ''' </summary>
    Protected Function FullField(table As POOrderQueryTable, field As String) As String
        Return If(table = POOrderQueryTable.POHeadTable, POHead, PODet) & "." & field
    End Function


    Protected Overridable Sub Build()
        Me.SelectFromTable(POHead)

        AddDetailJoin()

        AddColumns()

        AddSelections()

        AddOrderBy()

    End Sub

    Protected Overridable Sub AddSelections()

        AddLineConditions()

        AddLimitToSupplier()

    End Sub

    Protected Overridable Sub AddColumns()

        ' A Columns value other than Nothing is used as given; otherwise every column from both
        ' tables is selected.
        If Columns IsNot Nothing Then
            Me.SelectColumns(Columns)
        Else
            Me.SelectColumns(
                POHead & ".*",
                PODet & ".*"
            )
        End If


    End Sub


    Protected Sub AddLimitToSupplier()

        If Not String.IsNullOrWhiteSpace(Me.LimitToSupplier) Then
            Me.AddWhere("supplier", Me.LimitToSupplier)
        End If

    End Sub


    Protected Sub AddOrderBy()

        MyBase.AddOrderBy(FullField(POOrderQueryTable.POHeadTable, "order_no"), QueryBuilder.Enums.Sorting.Ascending)

    End Sub

    Protected Sub AddLineConditions()
        'lines related
        AddLineTypeConditions()
    End Sub

    ''' <summary>
    ''' Each line type becomes an OR alternative on one clause: for {A, B}, the first pass adds
    ''' line_type = A and the second ORs B onto that same clause. Nothing or an empty array adds no
    ''' condition.
    ''' </summary>
    Protected Sub AddLineTypeConditions()

        Dim typeStr As New Text.StringBuilder
        Dim where As WhereClause = Nothing

        If LineTypes IsNot Nothing Then
            typeStr.Append(" line_type in (")
            For Each element As String In LineTypes
                If where Is Nothing Then
                    where = MyBase.AddWhere("line_type", element)
                Else
                    where.AddClause(QueryBuilder.Enums.LogicOperator.Or, element)
                End If
            Next
        End If

    End Sub

    Protected Sub AddDetailJoin()
        Me.AddJoin(QueryBuilder.Enums.JoinType.InnerJoin, FullTableNameFunc.Invoke("podetm"), "order_no", QueryBuilder.Enums.Comparison.Equals,
                      FullTableNameFunc.Invoke("poheadm"), "order_no")
    End Sub


    Public Function BuildQuery() As String
        Me.Build()
        Return MyBase.BuildQuery()
    End Function

End Class
