' When the batch calculates VAT itself, clears each detail line's VAT amount and both
' non-recoverable VAT figures so that supplied values are not kept; it never fails.
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.Item
Public Class ClearVATAmounts
    Inherits ItemValidator

    Protected Overrides Function Validate(ByVal financialTransItem As IFinancialTransItem) As Boolean
        If financialTransItem.Batch.CalculateVAT Then
            For Each detail As IFinancialTransDetail In financialTransItem.Details
                detail.VatAmount = Nothing
                detail.CurrNonRecoverableVat = Nothing
                detail.LocalNonRecoverableVAT = Nothing
            Next
        End If
        Return True
    End Function
End Class
End Namespace
