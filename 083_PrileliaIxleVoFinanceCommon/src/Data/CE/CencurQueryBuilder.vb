' Builds a SELECT over the cencurm currency table, filtered by base, year, code and type. When
' ProjectConfig.DA0659 is set, it left-joins cencurem on those four key columns and selects its
' columns too. BuildQuery runs Build, which calls the table, join, column, condition and order
' hooks in a fixed order before the base class renders the SQL.
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.API.Framework.QueryBuilder
Imports Prilelia.API.Framework.QueryBuilder.Enums

Namespace Data.CE
    Public Class CencurQueryBuilder
        Inherits SageQueryBuilder

        Public Enum ExchangeQueryTable
            ExchangeTable
        End Enum
        ''' <summary>
        ''' These four values feed AddConditions and must be set before BuildQuery is called.
        ''' </summary>
        Public Property Base As String
        Public Property Code As String
        Public Property Year As String
        Public Property Type As String

        Public Sub New()
        End Sub

        Public Sub New(fullTableNameFunc As Func(Of String, String))
            MyBase.New(fullTableNameFunc)
        End Sub


        Public ReadOnly Property Cencur()
            Get
                ' Table names are resolved through FullTableNameFunc on every access.
                Return FullTableNameFunc("cencurm")
            End Get
        End Property

        Public ReadOnly Property Cencure()
            Get
                Return FullTableNameFunc("cencurem")
            End Get
        End Property

        Private _columns As String()
        ''' <summary>
        ''' The enum has a single value, and the result is always prefixed with the cencurm name.
        ''' </summary>
        Protected Function FullField(table As ExchangeQueryTable, field As String) As String
            Return Cencur & "." & field
        End Function


        ''' <summary>
        ''' The order matters: the source table and join must be in place before columns and
        ''' conditions are added. Derived builders can override this whole sequence.
        ''' </summary>
        Protected Overridable Sub Build()
            SelectFromTable(Cencur)
            AddDetailJoin()
            AddColumns()
            AddConditions()
            AddOrderBy()
        End Sub


        Protected Sub AddColumns()
            ' Without an explicit column list, all cencurm columns are selected, plus all cencurem
            ' columns when the detail join is active.
            If _columns IsNot Nothing Then
                SelectColumns(_columns)
            Else
                Dim selectcol As New List(Of String)
                selectcol.Add(Cencur & ".*")
                If ProjectConfig.DA0659 Then
                    selectcol.Add(Cencure & ".*")
                End If

                SelectColumns(selectcol)
            End If
        End Sub


        Protected Sub AddOrderBy()
        End Sub


        Protected Overridable Sub AddConditions()
            AddWhere(Cencur & ".currency_base", Comparison.Equals, Base)
            AddWhere(Cencur & ".currency_year", Comparison.Equals, Year)
            AddWhere(Cencur & ".currency_code", Comparison.Equals, Code)
            AddWhere(Cencur & ".currency_type", Comparison.Equals, Type)
        End Sub


        Protected Sub AddDetailJoin()
            If ProjectConfig.DA0659 Then
                ' A left join keeps currencies that have no cencurem detail row.
                Dim join As New JoinClause(JoinType.LeftJoin, Cencure, Cencur)
                With join
                    .ColumnList.Add(New JoinColumn("currency_base", "currency_base", Comparison.Equals))
                    .ColumnList.Add(New JoinColumn("currency_year", "currency_year", Comparison.Equals))
                    .ColumnList.Add(New JoinColumn("currency_code", "currency_code", Comparison.Equals))
                    .ColumnList.Add(New JoinColumn("currency_type", "currency_type", Comparison.Equals))

                End With
                AddJoin(join)
            End If
        End Sub


        ''' <summary>
        ''' Because this Shadows the base method, a call made through a SageQueryBuilder reference
        ''' runs the base BuildQuery and skips Build.
        ''' </summary>
        Public Shadows Function BuildQuery() As String
            Build()
            Return MyBase.BuildQuery
        End Function


    End Class
End Namespace
