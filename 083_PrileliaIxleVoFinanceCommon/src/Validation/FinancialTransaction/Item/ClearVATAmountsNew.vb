' When the item's batch calculates VAT, sets each detail's VAT amount and both non-recoverable VAT
' amounts to no value, and otherwise leaves them alone. It always returns True.
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Types.Financial
Namespace Validation.FinancialTransaction.Item
    Public Class ClearVATAmountsNew
        Inherits ItemValidatorNew

        Protected Overrides Function InternalValidate(financialTransItem As BusinessDTO) As Boolean
            Dim transItem = CType(financialTransItem, IFinancialTransItem)
            If transItem.Batch.CalculateVAT Then
                For Each detail As IFinancialTransDetail In transItem.Details
                    ' New Double? is an empty nullable, which is Nothing, not zero.
                    detail.VatAmount = New Double?
                    detail.CurrNonRecoverableVat = New Double?
                    detail.LocalNonRecoverableVAT = New Double?
                Next

            End If
            Return True
        End Function

    End Class
End Namespace
