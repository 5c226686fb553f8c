' When the batch calculates VAT, removes every line except the goods lines from the item; it
' always passes.
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.Item
Public Class ClearVATLines
    Inherits ItemValidator

    Protected Overrides Function Validate(ByVal financialTransItem As IFinancialTransItem) As Boolean
        If financialTransItem.Batch.CalculateVAT Then
            financialTransItem.DeleteAllButGoodsLines()
        End If
        Return True
    End Function
End Class
End Namespace
