Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.PostDetails

    Public Class UserTotalsNew
        Inherits Common.Validation.FinancialTransaction.Item.ItemValidatorNew

        Protected Overrides Function InternalValidate(ByVal transItem As DTO.Base.BusinessDTO) As Boolean
            Dim item As FinancialTransItemDTO = transItem
            Dim total As Decimal = 0
            With item
                ' Missing user goods or VAT counts as zero, so with goods 100 and no VAT entered
                ' the total compared is 100.
                total = DirectCast(.UserItemTotal, Double?).GetValueOrDefault(0) + DirectCast(.UserItemVATTotal, Double?).GetValueOrDefault(0)
                ' Checked only when the batch does not calculate VAT and a user goods total was
                ' entered; otherwise it always passes.
                If Not .Batch.CalculateVAT AndAlso (.UserItemTotal IsNot Nothing) Then
                    If (total <> .CurrencyGrossItemTotal) Then
                        AddMessage("UserItemTotalError", total, .CurrencyGrossItemTotal)
                        Return False
                    End If
                End If
            End With
            Return True
        End Function
    End Class

End Namespace
