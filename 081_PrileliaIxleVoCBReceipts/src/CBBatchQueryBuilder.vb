' Builds the SQL for reading a cash book batch. Build selects cbbatchm rows for BatchNo,
' left-joins prcbm and cbbatchgm when their settings are on, adds all columns from each joined
' table and sorts by supplier then cheque number. BuildGetExistingItem uses the same builder calls
' to find batches that already hold a supplier and cheque number.
Imports Prilelia.API.Framework.QueryBuilder
Imports Prilelia.API.Framework.QueryBuilder.Enums
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types.Project

Public Class CBBatchQueryBuilder
    Inherits FinanceBatchQueryBuilder

    ''' <summary>
    ''' The table name is resolved through FullTableNameFunc on every read, so joins, columns and
    ''' conditions all use the same resolved name.
    ''' </summary>
    Public ReadOnly Property CBBatch
        Get
            Return FullTableNameFunc.Invoke("cbbatchm")
        End Get
    End Property

    Public ReadOnly Property PrCb
        Get
            Return FullTableNameFunc.Invoke("prcbm")
        End Get
    End Property

    Public ReadOnly Property Cbbatchgm
        Get
            Return FullTableNameFunc.Invoke("cbbatchgm")
        End Get
    End Property

    Public Overrides Function BuildGetQuery() As String
        Build()
        Return MyBase.BuildQuery()
    End Function

    ''' <summary>
    ''' Returns batch_no for rows matching supplier and cheque number. For example, accountNo A1,
    ''' itemNo 100 and excludeBatch 7 finds the other batches using cheque 100 for A1, while an
    ''' empty or Nothing excludeBatch searches every batch.
    ''' </summary>
    Public Overrides Function BuildGetExistingItem(ByVal accountNo As String, _
                                                   ByVal itemNo As String, _
                                                   ByVal excludeBatch As String) As String
        SelectFromTable(CBBatch)
        SelectColumns(New String() {"batch_no"})
        AddWhere(".supplier", accountNo)
        AddWhere(".cheque_no", itemNo)
        If Not String.IsNullOrEmpty(excludeBatch) Then
            AddWhere(".batch_no", Enums.Comparison.NotEquals, excludeBatch)
        End If
        Return BuildQuery()
    End Function

    ''' <summary>
    ''' Joins go in before columns because AddColumns selects from the joined tables. Both methods
    ''' test the same two settings, so changing one test alone would select columns from a table
    ''' that was never joined.
    ''' </summary>
    Protected Overridable Sub Build()
        SelectFromTable(CBBatch)
        AddJoins()
        AddColumns()
        AddBatchCondition()
        AddOrderBy(CBBatch & ".supplier", Enums.Sorting.Ascending)
        AddOrderBy(CBBatch & ".cheque_no", Enums.Sorting.Ascending)
    End Sub

    Protected Sub AddBatchCondition()
        AddWhere(CBBatch & ".batch_no", BatchNo)
    End Sub

    Protected Sub AddColumns()
        Dim fieldList As New List(Of String)
        fieldList.Add(CBBatch & ".*")

        If SageConfig.GetString("PR_INSTAL") = "YES" Then fieldList.Add(PrCb & ".*")
        If ProjectConfig.DA0370 Then
            fieldList.Add(Cbbatchgm & ".*")
        End If
        SelectColumns(fieldList)
    End Sub

    Protected Sub AddJoins()
        If SageConfig.GetString("PR_INSTAL") = "YES" Then
            ' A left join keeps batch rows with no prcbm match, and rows are matched on four key
            ' pairs whose names differ in prcbm.
            Dim prCbJoin As New JoinClause(JoinType.LeftJoin, PrCb, CBBatch)
            prCbJoin.ColumnList.Add(New JoinColumn("batch_no", "batch_num"))
            prCbJoin.ColumnList.Add(New JoinColumn("cheque_no", "chq_num"))
            prCbJoin.ColumnList.Add(New JoinColumn("supplier", "suppcode"))
            prCbJoin.ColumnList.Add(New JoinColumn("page_no", "page_num"))
            AddJoin(prCbJoin)
        End If

        If ProjectConfig.DA0370 Then
            Dim cbbatchgmJoin As New JoinClause(JoinType.LeftJoin, Me.Cbbatchgm, CBBatch)
            cbbatchgmJoin.ColumnList.Add(New JoinColumn("batch_no", "batch_no"))
            cbbatchgmJoin.ColumnList.Add(New JoinColumn("cheque_no", "cheque_no"))
            cbbatchgmJoin.ColumnList.Add(New JoinColumn("supplier", "supplier"))
            cbbatchgmJoin.ColumnList.Add(New JoinColumn("page_no", "page_no"))
            AddJoin(cbbatchgmJoin)
        End If
    End Sub

End Class
