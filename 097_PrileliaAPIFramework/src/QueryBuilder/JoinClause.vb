' Describes a join between two tables. JoinClause holds the join type and both table names, and
' its ColumnList holds JoinColumn pairs, each compared with an operator. One constructor seeds a
' single pair, and the other leaves the list empty so callers add pairs through ColumnList.
Imports System.Collections.Generic

Namespace QueryBuilder

Public Class JoinColumn
    Public FromColumn As String
    Public ToColumn As String
    Public ComparisonOperator As Enums.Comparison
    Private _UseLiteralValue As Boolean
    Private _LiteralValue As String

    Public Sub New(ByVal fromColumn As String, ByVal toColumn As String, ByVal comparisonOperator As Enums.Comparison)
        Me.FromColumn = fromColumn
        Me.ToColumn = toColumn
        Me.ComparisonOperator = comparisonOperator
        ' UseLiteralValue starts false, and LiteralValue stays Nothing until a caller sets it.
        Me.UseLiteralValue = False
    End Sub

    Public Property UseLiteralValue As Boolean
        Get
            Return _UseLiteralValue
        End Get
        Set(value As Boolean)
            _UseLiteralValue = value
        End Set
    End Property

    Public Property LiteralValue As String
        Get
            Return _LiteralValue
        End Get
        Set(value As String)
            _LiteralValue = value
        End Set
    End Property
End Class

Public Class JoinClause
    Public JoinType As Enums.JoinType
    Public FromTable As String
    Public ToTable As String

    Private _columnList As List(Of Prilelia.API.Framework.QueryBuilder.JoinColumn)

    Public ReadOnly Property ColumnList As List(Of JoinColumn)
        Get
            ' The list is created on first read, so the getter never returns Nothing and callers
            ' need no null check.
            If _columnList Is Nothing Then _columnList = New List(Of JoinColumn)
            Return _columnList
        End Get
    End Property

    ''' <summary>
    ''' Parameters come in to-table, to-column, operator, from-table, from-column order, but
    ''' JoinColumn takes the from column first.
    ''' </summary>
    Public Sub New(ByVal join As Enums.JoinType, ByVal toTableName As String, ByVal toColumnName As String, ByVal [operator] As Enums.Comparison, ByVal fromTableName As String, ByVal fromColumnName As String)
        JoinType = join
        FromTable = fromTableName
        ColumnList.Clear()
        ColumnList.Add(New JoinColumn(fromColumnName, toColumnName, [operator]))

        ToTable = toTableName
    End Sub

    Public Sub New(ByVal join As Enums.JoinType, ByVal toTableName As String, ByVal fromTableName As String)
        JoinType = join
        FromTable = fromTableName
        ColumnList.Clear()
        ToTable = toTableName
    End Sub
End Class

End Namespace
