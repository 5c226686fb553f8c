Imports Prilelia.API.Framework.QueryBuilder
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace DAO

    ''' <summary>
    ''' Builds the SQL for one purchase invoice batch from plinvm, one row per invoice page, with the
    ''' project (prpim), VAT register (plinvgm) and extended rate (plinvem) rows of the page when
    ''' the configuration has them; the rows come in supplier, item and page order, as
    ''' PLInvoiceResultSetExtractor reads them.
    ''' </summary>
    Public Class PLInvoiceBatchQueryBuilder
        Inherits FinanceBatchQueryBuilder

        Private ReadOnly Property PLInv As String
            Get
                Return FullTableNameFunc.Invoke("plinvm")
            End Get
        End Property

        Public Overrides Function BuildGetQuery() As String
            SelectFromTable(PLInv)
            Dim fieldList As New List(Of String) From {PLInv & ".*"}
            If SageConfig.GetString("PR_INSTAL") = "YES" Then
                Dim prPi As New JoinClause(Enums.JoinType.LeftJoin, FullTableNameFunc.Invoke("prpim"), PLInv)
                prPi.ColumnList.Add(New JoinColumn("batch", "batch_num"))
                prPi.ColumnList.Add(New JoinColumn("supplier", "acc_num"))
                prPi.ColumnList.Add(New JoinColumn("item", "inv_num"))
                AddJoin(prPi)
                fieldList.Add(FullTableNameFunc.Invoke("prpim") & ".*")
            End If
            For Each extension In {If(ProjectConfig.DA0370, "plinvgm", Nothing), If(ProjectConfig.DA0659, "plinvem", Nothing)}.Where(Function(t) t IsNot Nothing)
                Dim join As New JoinClause(Enums.JoinType.LeftJoin, FullTableNameFunc.Invoke(extension), PLInv)
                For Each column In {"batch", "supplier", "item", "page_no"}
                    join.ColumnList.Add(New JoinColumn(column, column))
                Next
                AddJoin(join)
                fieldList.Add(FullTableNameFunc.Invoke(extension) & ".*")
            Next
            SelectColumns(fieldList)
            AddWhere(PLInv & ".batch", BatchNo)
            AddOrderBy(PLInv & ".supplier", Enums.Sorting.Ascending)
            AddOrderBy(PLInv & ".item", Enums.Sorting.Ascending)
            AddOrderBy(PLInv & ".page_no", Enums.Sorting.Ascending)
            Return BuildQuery()
        End Function

        ''' <summary>
        ''' The batches holding this supplier's item, but for excludeBatch when one is given.
        ''' </summary>
        Public Overrides Function BuildGetExistingItem(accountNo As String, itemNo As String, excludeBatch As String) As String
            SelectFromTable(PLInv)
            SelectColumns("batch")
            AddWhere("supplier", accountNo)
            AddWhere("item", itemNo)
            If Not String.IsNullOrEmpty(excludeBatch) Then
                AddWhere("batch", Enums.Comparison.NotEquals, excludeBatch)
            End If
            Return BuildQuery()
        End Function

    End Class

End Namespace

''' <summary>
''' The analysis codes of an invoice's lines (planalm), by line number counted from 0.
''' </summary>
Friend Class PLInvoiceAnalysisCodesResultSetExtractor
    Implements Spring.Data.Generic.IResultSetExtractor(Of Dictionary(Of Integer, AnalysisCodesDTO))

    Public Function ExtractData(reader As IDataReader) As Dictionary(Of Integer, AnalysisCodesDTO) Implements Spring.Data.Generic.IResultSetExtractor(Of Dictionary(Of Integer, AnalysisCodesDTO)).ExtractData
        Dim codes As New Dictionary(Of Integer, AnalysisCodesDTO)
        While reader.Read()
            Dim row As Prilelia.API.Framework.Data.NullMappingDataReader = reader
            codes(CInt(row.GetString("line"))) = New AnalysisCodesDTO With {
                .Code1 = row.GetString("analysis1"), .Code2 = row.GetString("analysis2"), .Code3 = row.GetString("analysis3")}
        End While
        Return codes
    End Function
End Class
