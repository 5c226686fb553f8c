' Marks a sales invoice detail line with goods VAT indicator G when its invoice uses exclusive
' VAT, and never fails.
Imports Prilelia.IxleVo.Finance.Types.SL.DTO
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Common


Namespace Validation.Details

    Public Class SalesInvoiceDetailLineValidator
        Inherits SEDTOValidatorNew(Of SLInvoiceDetailDTO)


        Protected Overrides Function InternalValidate(ByVal objectToValidate As SLInvoiceDetailDTO) As Boolean

            ' The parent SLInvoiceDTO must be set; other VAT methods leave the indicator
            ' unchanged.
            If objectToValidate.SLInvoiceDTO.VATMethod = FinancialTransVATMethodEnum.Exclusive Then
                objectToValidate.GoodsVATIndicator = "G"
            End If

            Return True
        End Function

    End Class

End Namespace
