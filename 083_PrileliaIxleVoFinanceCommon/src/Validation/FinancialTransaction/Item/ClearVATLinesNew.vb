' When the item's batch calculates VAT, asks the item to delete every line except goods lines. It
' changes nothing otherwise and always returns True.
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.Item
    Public Class ClearVATLinesNew
        Inherits ItemValidatorNew

        Protected Overrides Function InternalValidate(financialTransItem As BusinessDTO) As Boolean
            Dim transItem = CType(financialTransItem, IFinancialTransItem)
            If transItem.Batch.CalculateVAT Then
                transItem.DeleteAllButGoodsLines()
            End If
            Return True
        End Function
    End Class
End Namespace
