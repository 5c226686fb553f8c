Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.API.Framework

Namespace Validation.FinancialTransaction.Item
    ''' <summary>
    ''' Calculates the Settlement Discount values or percentages for the Invoice DTO
    ''' </summary>
    Public Class SettlementDiscountValueCalculateNew
        Inherits SEDTOValidatorNew(Of Types.InvoiceBaseDTO)

        Protected Overrides Function InternalValidate(ByVal invoiceBase As Types.InvoiceBaseDTO) As Boolean

            ' Discount values are rounded to the account currency's decimal places, and
            ' percentages always to 5 places.
            Dim dp = invoiceBase.AccountBaseCurrConv.DecimalPlaces
            With invoiceBase
                SetByValueOrPercentage(.SettlementDiscount1, .CurrencyItemTotal, dp)
                SetByValueOrPercentage(.SettlementDiscount2, .CurrencyItemTotal, dp)
                SetByValueOrPercentage(.SettlementDiscount3, .CurrencyItemTotal, dp)
                SetByValueOrPercentage(.SettlementDiscount4, .CurrencyItemTotal, dp)
            End With

            Return True
        End Function

        Protected Sub SetByValueOrPercentage(ByVal settDiscount As SettlementDiscountDTO, ByVal itemTotal As Double, ByVal dp As Integer)
            With settDiscount
                ' With no value, it is derived from the percentage, and a missing percentage gives
                ' 0. For example, 2.5% of 1234.56 is 30.864 before rounding to 2 places.
                If Not .DiscountValue.HasValue Then
                    ' Set by Percentage
                    .DiscountValue = APIUtils.NewRound(.Percentage.GetValueOrDefault(0) * itemTotal / 100, dp)
                ' An explicit zero value, or no item total, forces the percentage to 0, whatever
                ' was entered.
                ElseIf .DiscountValue.Value = 0 OrElse itemTotal = 0 Then
                    .Percentage = 0
                Else
                    ' Set by value
                    .Percentage = APIUtils.NewRound(.DiscountValue.Value * 100 / itemTotal, 5)
                End If
            End With
        End Sub

    End Class

End Namespace
