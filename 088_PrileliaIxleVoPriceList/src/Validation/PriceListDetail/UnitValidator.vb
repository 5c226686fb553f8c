' Fails a price list detail whose unit is filled in but unknown to STUnitDAO, adding a message
' that names the unit; a blank or whitespace unit passes without a lookup.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.PriceList

Namespace Validation.PriceListDetail

    Public Class UnitValidator
        Inherits SEDTOWarningValidatorBase(Of PriceListDetailDTO)

        Property STUnitDAO As ISTUnitDAO

        Protected Overrides Function InternalValidate(objectToValidate As PriceListDetailDTO) As Boolean
            Dim result As Boolean = True

            If Not String.IsNullOrWhiteSpace(objectToValidate.Unit) Then
                If STUnitDAO.Exist(objectToValidate.Unit) = False Then
                    AddMessage("UnitValidatorException.UnitNotExist", objectToValidate.Unit)

                    result = False
                End If
            End If
            Return result
        End Function
    End Class
End Namespace
