Imports System.Collections
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CB.DTO
Imports Prilelia.IxleVo.Finance.Types.Financial

''' <summary>
''' Sorts the batches of a cash book sheet into receipts and payments: a batch with a payment type
''' (manual, cheque ...) is a payment, posted on the purchase side; any other is a receipt, posted
''' on the sales side.
''' </summary>
Public Class CBSplitBatchesByType
    Implements ISplitBatchesByType

    Public Function Split(baseDTO As IEnumerable) As IEnumerable Implements ISplitBatchesByType.Split
        For Each batch As CBBatchDTO In baseDTO
            batch.ModuleLedger = If(String.IsNullOrWhiteSpace(batch.PaymentType), ModuleLedgerEnum.SL, ModuleLedgerEnum.PL)
        Next
        Return baseDTO
    End Function

    ''' <summary>No job calls it: each batch is one type by its payment type.</summary>
    Public Sub HasMixedBatches(baseDTO As MainBusinessDTO) Implements ISplitBatchesByType.HasMixedBatches
        Throw New NotSupportedException()
    End Sub
End Class
