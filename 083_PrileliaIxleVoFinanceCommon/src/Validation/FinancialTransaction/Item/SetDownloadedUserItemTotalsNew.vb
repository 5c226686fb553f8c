' Sets CurrencyItemTotal to UserItemTotal minus UserItemVATTotal, and validation always passes.
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.DTO.Base

Namespace Validation.FinancialTransaction.Item
Public Class SetDownloadedUserItemTotalsNew
    Inherits Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item.ItemValidatorNew

#Region "Methods"

    Protected Overrides Function InternalValidate(ByVal transItem As BusinessDTO) As Boolean
        With CType(transItem, IFinancialTransItem)
            ' For example, a user total of 120 with 20 VAT gives 100.
            .CurrencyItemTotal = .UserItemTotal - .UserItemVATTotal
        End With
        Return True

    End Function

#End Region

End Class
End Namespace
