' Rounds VAT amounts on detail lines. Validate ignores goods lines and, only when
' ProjectConfig.DA0370 is on, builds a one-off VATItemDTO for the line, rounds it, and writes the
' rounded local VAT into both VatAmount and LocalValue; it never fails. The public RoundVATItem
' rounds every entry in a line's VATData. Both paths share the private overload, which uses the
' DA0370 rounding helpers when DoDA0370Round allows and plain decimal-place rounding otherwise.
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.API.Framework

Namespace Validation.FinancialTransaction.Detail

    Public Class RoundVATLine
        Inherits VATValidatorBase

        Protected Overrides Function Validate( _
                ByVal financialTransDetail As IFinancialTransDetail) _
            As Boolean

            If financialTransDetail.GoodsVATIndicator = "G" Then
                Return True
            End If

            If ProjectConfig.DA0370 Then
                Dim itemVatData As New VATItemDTO With {.VatCode = financialTransDetail.VATCode, .CurrNetAmount = 0.0, .LocalNetAmount = 0.0, .LineNumber = financialTransDetail.LineNumber, .CurrNonRecVAT = 0.0}

                ' Non-recoverable VAT is copied onto the item only when the batch does not
                ' calculate VAT itself.
                If Not financialTransDetail.ItemDTO.Batch.CalculateVAT Then
                    itemVatData.CurrNonRecVAT = financialTransDetail.CurrNonRecoverableVat.Value
                    itemVatData.LocalNonRecVAT = financialTransDetail.LocalNonRecoverableVat.Value
                End If

                RoundVATItem(itemVatData, financialTransDetail)

                ' Both fields receive the same rounded local amount, so after this step LocalValue
                ' on a VAT line equals its VatAmount.
                financialTransDetail.VatAmount = itemVatData.RoundLocalVatAmount
                financialTransDetail.LocalValue = itemVatData.RoundLocalVatAmount

            End If

            Return True

        End Function

        Public Sub RoundVATItem(ByVal financialTransDetail As IFinancialTransDetail)

            For Each oItem As VATItemDTO In financialTransDetail.VATData
                RoundVATItem(oItem, financialTransDetail)
            Next

        End Sub

        Private Sub RoundVATItem(ByVal oItem As VATItemDTO, ByVal financialTransDetail As IFinancialTransDetail)
            If DoDA0370Round(financialTransDetail) Then
                oItem.RoundCurrVatAmount = DA0370RoundCurr(oItem.CurrVATAmount, financialTransDetail)
                oItem.RoundLocalVatAmount = DA0370RoundLocal(oItem.CurrVATAmount, financialTransDetail)

            Else
                oItem.RoundCurrVatAmount = APIUtils.NewRound(oItem.CurrVATAmount, financialTransDetail.ItemDTO.AccountBaseCurrConv.DecimalPlaces)
                oItem.RoundLocalVatAmount = APIUtils.NewRound(oItem.LocalVATAmount, SageConfig.LocDp)

            End If

        End Sub

    End Class

End Namespace
