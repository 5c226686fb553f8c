Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.API.Framework

Namespace Validation.FinancialTransaction.Item
    Public Class SettlementDiscountValueCalculate
        Inherits SEDTOValidator(Of InvoiceBaseDTO)

        Protected Overrides Function Validate(ByVal invoiceBase As InvoiceBaseDTO) As Boolean
            ' Amounts round to the decimal places of the account's base currency conversion.
            Dim roundOf As Integer = invoiceBase.AccountBaseCurrConv.DecimalPlaces

            With invoiceBase
                SetByValueOrPercentage(.SettlementDiscount1, .CurrencyItemTotal, roundOf)
                SetByValueOrPercentage(.SettlementDiscount2, .CurrencyItemTotal, roundOf)
                SetByValueOrPercentage(.SettlementDiscount3, .CurrencyItemTotal, roundOf)
                SetByValueOrPercentage(.SettlementDiscount4, .CurrencyItemTotal, roundOf)
            End With

            Return True

        End Function

        'Default 0 if no result
        Protected Sub SetByValueOrPercentage(ByVal settDiscount As SettlementDiscountDTO, ByVal itemTotal As Double, ByVal dp As Integer)
            With settDiscount

                ' With no amount, it is derived from the percentage, and a missing percentage
                ' counts as 0; for example, 2% of 250 at 2 places gives 5.00.
                If .DiscountValue Is Nothing Then
                    'Amount given by percentage
                    .DiscountValue = APIUtils.NewRound(.Percentage.GetValueOrDefault(0) * itemTotal / 100, dp)

                ' A zero total is caught here, so the division below never divides by it.
                ElseIf .DiscountValue = 0 OrElse itemTotal = 0 Then
                    'Amount given by other value and zero has been entered, or there is no item total
                    .Percentage = 0

                Else
                    'Amount given by otherValue
                    .Percentage = APIUtils.NewRound((.DiscountValue.Value * 100) / itemTotal, 5)

                End If
            End With
        End Sub

    End Class
End Namespace
