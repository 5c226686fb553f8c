' Validates the account on a price list detail, adding a message and failing when an OP-mode
' detail names an account that the customer data access cannot find.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Common.Data.SL
Imports Prilelia.IxleVo.Finance.Types.PriceList
Imports Prilelia.API.Common.Validation

Namespace Validation.PriceListDetail

    Public Class CustomerValidator
        Inherits SEDTOWarningValidatorBase(Of PriceListDetailDTO)


        Public Property CustomerDAO As ICustomerDAO

        Protected Overrides Function InternalValidate(objectToValidate As PriceListDetailDTO) As Boolean
            Dim result As Boolean = True

            ' Other modes and blank accounts pass without a lookup.
            If objectToValidate.PriceListDTO.Mode = EnumPriceListMode.OP Then

                If Not String.IsNullOrWhiteSpace(objectToValidate.Account) Then
                    ' CustomerDAO must also implement IAccountDAO, or DirectCast throws
                    ' InvalidCastException.
                    Dim customer = DirectCast(CustomerDAO, IAccountDAO).GetAccount(objectToValidate.Account)

                    If customer Is Nothing Then
                        AddMessage("CustomerValidatorException.InvalidCustomer", objectToValidate.Account)

                        result = False
                    End If
                End If
            End If
            Return result
        End Function
    End Class
End Namespace
