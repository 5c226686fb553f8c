' Applies the same blank-VAT-code rejection as VatCodeMandatory, but in the DetailValidatorNew
' pipeline, which hands over a BusinessDTO.
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.Financial
Namespace Validation.FinancialTransaction.Detail

    Public Class VatCodeMandatoryNew
        Inherits DetailValidatorNew

        Protected Overrides Function InternalValidate(ByVal vatableFinancialDetail As Prilelia.DTO.Base.BusinessDTO) As Boolean
            ' The two-step cast needs the DTO to implement both IFinancialTransDetail and
            ' IVatableFinancialDetail; otherwise an InvalidCastException propagates.
            Dim financialDetail = CType(CType(vatableFinancialDetail, IFinancialTransDetail), IVatableFinancialDetail)
            If String.IsNullOrWhiteSpace(financialDetail.VATCode) Then
                AddMessage("VatCodeMissing")
                Return False
            End If
            Return True
        End Function

    End Class

End Namespace
