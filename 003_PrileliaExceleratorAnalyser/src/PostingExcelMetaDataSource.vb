Imports Prilelia.Excelerator.MetaData
Imports Prilelia.IxleVo.Finance.Types.BudgetActuals

''' <summary>
''' The posting sheets' layout: the analysis sheets that a drill-down writes (the transactions, in
''' the groups starting TransactionGroup), their adjustment columns, and the audit sheet of the
''' adjustments (the groups ending AdjustmentGroup). The transaction's own fields of the audit
''' sheet are those of the analysis sheet, so their group is both.
''' </summary>
Public Class PostingExcelMetaDataSource
    Implements Prilelia.Excelerator.Interfaces.IExcelMetaDataSource

    Private Const TransactionGroup As String = "TransactionGroup"
    Private Const AdjustmentGroup As String = "AdjustmentGroup"

    Public Function GetMetaData() As ExcelBasicMetaData Implements Prilelia.Excelerator.Interfaces.IExcelMetaDataSource.GetMetaData
        Dim layout As New ExcelBasicMetaData() With {.HasDownloadOnlyRanges = False}
        layout.GroupHeadingsList.Add(New ExcelDisplayGroup(TransactionGroup, "Transactions"))
        layout.GroupHeadingsList.Add(New ExcelDisplayGroup(TransactionGroup & AdjustmentGroup, "Adjusted transactions", TransactionGroup))
        layout.GroupHeadingsList.Add(New ExcelDisplayGroup(AdjustmentGroup, "Adjustments"))

        Call New ExcelMetaDataSource().CreateAdjustmentMetaData(Of PostingTransactionDTO)(layout.MetaDataFields)
        For Each field In layout.MetaDataFields.Where(Function(f) f.DisplayGroup = AdjustmentGroup AndAlso f.PropertyName.DTOType.EndsWith(".ActualTransactionDTO"))
            field.DisplayGroup = TransactionGroup & AdjustmentGroup
        Next

        With layout.MetaDataFields
            ' The adjustment's analysis codes (AnalyseSheet's adjustment columns; the audit sheet shows them on the transaction).
            .Add(Of PostingTransactionDTO)(Function(t) t.Analysis1, 1, String.Empty, "Adjust Analysis1").ShowInDesigner = False
            .Add(Of PostingTransactionDTO)(Function(t) t.Analysis2, 1, String.Empty, "Adjust Analysis2").ShowInDesigner = False
            .Add(Of PostingTransactionDTO)(Function(t) t.Analysis3, 1, String.Empty, "Adjust Analysis3").ShowInDesigner = False
            ' The rest of the transaction, on the analysis sheets.
            .Add(Of PostingTransactionDTO)(Function(t) t.ActualTransactionDTO.TransactionYear, 1, TransactionGroup, "Year").ShowInDesigner = False
            .Add(Of PostingTransactionDTO)(Function(t) t.ActualTransactionDTO.TransactionPeriod, 1, TransactionGroup, "Period").ShowInDesigner = False
            .Add(Of PostingTransactionDTO)(Function(t) t.ActualTransactionDTO.JournalDate, 1, TransactionGroup, "Journal Date").ShowInDesigner = False
            .Add(Of PostingTransactionDTO)(Function(t) t.ActualTransactionDTO.TransactionDate, 1, TransactionGroup, "Transaction Date").ShowInDesigner = False
        End With
        Return layout
    End Function
End Class
