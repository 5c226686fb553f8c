' Never fails: it only replaces a missing VAT flag on a price list detail with False, so the
' detail leaves validation with VAT set.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.PriceList

Namespace Validation.PriceListDetail

    Public Class VATValidator
        Inherits SEDTOWarningValidatorBase(Of PriceListDetailDTO)

        Protected Overrides Function InternalValidate(objectToValidate As PriceListDetailDTO) As Boolean
            Dim result As Boolean = True

            If Not objectToValidate.VAT.HasValue Then
                objectToValidate.VAT = False
            End If

			Return result
        End Function
    End Class
End Namespace
