' Skips the inherited VAT code validation when the VAT code is Nothing and the goods/VAT indicator
' is "R"; otherwise the base class decides.
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Detail

Namespace Validation.Detail
    Public Class PLVatCodeValidator
        Inherits VatCodeValidatorNew

        Protected Overrides Function InternalValidate(vatableFinancialDetail As BusinessDTO) As Boolean
            Dim vatableDetail As IFinancialTransDetail = CType(vatableFinancialDetail, IFinancialTransDetail)
            ' Both conditions must hold; a Nothing code with any other indicator goes to the base
            ' check.
            If vatableDetail.VATCode Is Nothing AndAlso vatableDetail.GoodsVATIndicator = "R" Then
                Return True
            End If

            Return MyBase.InternalValidate(vatableDetail)
        End Function
    End Class
End Namespace
