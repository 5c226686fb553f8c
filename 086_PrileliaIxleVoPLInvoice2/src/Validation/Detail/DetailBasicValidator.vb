' Checks one invoice detail line and fills in missing net values. When the batch does not
' calculate VAT, the line must carry a goods/VAT indicator. When only a gross value is present,
' local value and VAT amount are derived from the supplied VAT amount or from the VAT code
' percentage looked up through VATCodeDAO.
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Common.Data.CE
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.PL

Namespace Validation.Detail
    Public Class DetailBasicValidator
        Inherits SEDTOValidatorNew(Of PLInvoiceDetailDTO)


        Public Property VATCodeDAO As IVATCodeDAO

        Protected Overrides Function InternalValidate(objectToValidate As PLInvoiceDetailDTO) As Boolean
            With objectToValidate
                If Not .PLInvoiceDTO.Batch.CalculateVAT And (.GoodsVATIndicator Is Nothing OrElse String.IsNullOrWhiteSpace(.GoodsVATIndicator)) Then
                    AddMessage("DetailBasicValidator.MissingGoodsVatInd")
                    Return False
                End If

                If .LocalValue Is Nothing And Not .GrossValue Is Nothing Then
                    If Not .VATAmount Is Nothing Then
                        .LocalValue = .GrossValue - CType(.VATAmount, Double)
                    Else
                        Dim vatCode As VATCodeDTO = VATCodeDAO.GetData(.VATCode)

                        If Not vatCode Is Nothing Then
                            ' Splits gross by the code's percentage: gross 120 at 20 gives
                            ' 12000/120 = 100 local and 20 VAT; an unknown code leaves both unset
                            ' and the line still passes.
                            .LocalValue = (.GrossValue * 100) / (100 + vatCode.Percentage)
                            .VATAmount = .GrossValue - .LocalValue
                        End If
                    End If
                End If
            End With

            Return True
        End Function

    End Class
End Namespace
