' Rejects a cash book item with a negative total unless it belongs to a purchase ledger batch with
' payment type M.
Imports Prilelia.IxleVo.Finance.Types.CB.DTO
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.CashItemPostDetails

    Public Class CheckTotalSign
        Inherits CBItemPostDetailValidator

        Protected Overrides Function InternalValidate(cbItem As CBItemDTO) As Boolean
            With cbItem
                ' Negative totals are only allowed for manual payments
                If .ItemTotal < 0 And Not (.Batch.ModuleLedger = ModuleLedgerEnum.PL And .CBBatchDTO.PaymentType = "M") Then
                    AddMessage("TotalErrorNegativeValues", .Account, .ItemNo)
                    Return False
                Else
                    Return True
                End If
            End With
        End Function

    End Class

End Namespace
