' Checks a detail line's goods/VAT indicator, defaulting a blank one to "G" and otherwise
' accepting only "G", "V" or "R".
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Detail

Namespace Validation.Detail
    Public Class PLGoodsVATValidator
        Inherits GoodsVATValidatorNew

        Protected Overrides Function InternalValidate(plDetail As BusinessDTO) As Boolean
            ' The DTO must implement IFinancialTransDetail, or the cast throws.
            Dim GLCode = CType(plDetail, Finance.Types.Financial.IFinancialTransDetail)

            'Check goods vat indicator changed to
            If String.IsNullOrWhiteSpace(GLCode.GoodsVATIndicator) Then
                ' Written back onto the line, so later validators see "G".
                GLCode.GoodsVATIndicator = "G"

                Return True
            ElseIf GLCode.GoodsVATIndicator <> "G" And
                     GLCode.GoodsVATIndicator <> "V" And
                     GLCode.GoodsVATIndicator <> "R" Then
                AddMessage("InvalidGoodsVATIndicator", GLCode.GoodsVATIndicator)
                Return False
            End If

            Return True
        End Function
    End Class
End Namespace
