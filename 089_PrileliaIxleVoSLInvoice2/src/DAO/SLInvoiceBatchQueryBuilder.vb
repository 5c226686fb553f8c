Imports Prilelia.API.Framework.QueryBuilder
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace DAO

    ''' <summary>
    ''' Builds the SQL for one sales invoice batch from slinvm, one row per invoice page, with the
    ''' project (prsim), VAT register (slinvgm) and extended rate (slinvem) rows of the page and the
    ''' invoice's extra details (slitemextm) when the configuration has them; the rows come in
    ''' customer, item and page order, as SLInvoiceResultSetExtractor reads them.
    ''' </summary>
    Public Class SLInvoiceBatchQueryBuilder
        Inherits FinanceBatchQueryBuilder

        Private ReadOnly Property SLInv As String
            Get
                Return FullTableNameFunc.Invoke("slinvm")
            End Get
        End Property

        Public Overrides Function BuildGetQuery() As String
            SelectFromTable(SLInv)
            Dim fieldList As New List(Of String) From {SLInv & ".*"}
            If SageConfig.GetString("PR_INSTAL") = "YES" Then
                Dim prSi As New JoinClause(Enums.JoinType.LeftJoin, FullTableNameFunc.Invoke("prsim"), SLInv)
                prSi.ColumnList.Add(New JoinColumn("batch", "batch_num"))
                prSi.ColumnList.Add(New JoinColumn("customer", "acc_num"))
                prSi.ColumnList.Add(New JoinColumn("item", "inv_num"))
                AddJoin(prSi)
                fieldList.Add(FullTableNameFunc.Invoke("prsim") & ".*")
            End If
            For Each extension In {If(ProjectConfig.DA0370, "slinvgm", Nothing), If(ProjectConfig.DA0659, "slinvem", Nothing)}.Where(Function(t) t IsNot Nothing)
                Dim join As New JoinClause(Enums.JoinType.LeftJoin, FullTableNameFunc.Invoke(extension), SLInv)
                For Each column In {"batch", "customer", "item", "page_no"}
                    join.ColumnList.Add(New JoinColumn(column, column))
                Next
                AddJoin(join)
                fieldList.Add(FullTableNameFunc.Invoke(extension) & ".*")
            Next
            If ProjectConfig.DA1161 Then
                Dim extra As New JoinClause(Enums.JoinType.LeftJoin, FullTableNameFunc.Invoke("slitemextm"), SLInv)
                extra.ColumnList.Add(New JoinColumn("customer", "customer"))
                extra.ColumnList.Add(New JoinColumn("item", "item_no"))
                AddJoin(extra)
                fieldList.Add(FullTableNameFunc.Invoke("slitemextm") & ".*")
            End If
            SelectColumns(fieldList)
            AddWhere(SLInv & ".batch", BatchNo)
            AddOrderBy(SLInv & ".customer", Enums.Sorting.Ascending)
            AddOrderBy(SLInv & ".item", Enums.Sorting.Ascending)
            AddOrderBy(SLInv & ".page_no", Enums.Sorting.Ascending)
            Return BuildQuery()
        End Function

        ''' <summary>
        ''' The batches holding this customer's item, but for excludeBatch when one is given.
        ''' </summary>
        Public Overrides Function BuildGetExistingItem(accountNo As String, itemNo As String, excludeBatch As String) As String
            SelectFromTable(SLInv)
            SelectColumns("batch")
            AddWhere("customer", accountNo)
            AddWhere("item", itemNo)
            If Not String.IsNullOrEmpty(excludeBatch) Then
                AddWhere("batch", Enums.Comparison.NotEquals, excludeBatch)
            End If
            Return BuildQuery()
        End Function

    End Class

    ''' <summary>
    ''' The analysis codes of an invoice's lines (slanalm), by line number counted from 0.
    ''' </summary>
    Friend Class SLInvoiceAnalysisCodesResultSetExtractor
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

End Namespace
