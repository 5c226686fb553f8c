' Checks the supplier account only for purchase ledger price lists; every other mode returns true
' without any lookup.
Imports Prilelia.IxleVo.Common.Types.Base
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.PriceList
Imports Prilelia.IxleVo.Finance.Common.Data.PL
Imports Prilelia.IxleVo.Finance.Common.Data

Namespace Validation.PriceList
    Public Class SupplierValidator : Inherits SEDTOWarningValidatorBase(Of PriceListBaseDTO)

        Public Property PLSupplierDAO As ISupplierDAO

        Protected Overloads Overrides Function InternalValidate(Byval priceList As PriceListBaseDTO) As Boolean

            If priceList.Mode = EnumPriceListMode.PurchaseLedger Then

                ' Returns at the first failure, so a missing account never reaches the lookup and
                ' only one message is added.
                If String.IsNullOrWhiteSpace(priceList.Account) Then
                    AddMessage("SupplierValidatorException.SupplierCodeMissing")
                    Return False
                End If

                ' A Nothing result from GetAccount means no supplier exists with that code.
                If PLSupplierDAO.GetAccount(priceList.Account) Is Nothing Then
                    AddMessage("AccountValidator.SupplierNotFound", priceList.Account)
                    Return False
                End If

            End If
            Return True


        End Function
    End Class
End Namespace
