Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.PostDetails

    Public Class UserTotalsNew
        Inherits Common.Validation.FinancialTransaction.Item.ItemValidatorNew

        Protected Overrides Function InternalValidate(ByVal transItem As DTO.Base.BusinessDTO) As Boolean
            Dim item As FinancialTransItemDTO = transItem
            Dim total As Decimal = 0
            With item
                ' The user's total already holds the VAT, as a downloaded item's does, so goods 100
                ' and VAT 20 are entered as a total of 120.
                total = DirectCast(.UserItemTotal, Double?).GetValueOrDefault(0)
                ' Checked only when the batch does not calculate VAT and a user total was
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
