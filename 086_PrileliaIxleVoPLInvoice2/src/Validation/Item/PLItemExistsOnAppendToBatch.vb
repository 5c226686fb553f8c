' Casts the business DTO to a financial transaction item and runs the inherited append-to-batch
' item check on it.
Namespace Validation.Item
Public Class PLItemExistsOnAppendToBatch
    Inherits Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item.ItemExistsOnAppendToBatchNew

    Protected Overrides Function InternalValidate(objectToValidate As Prilelia.DTO.Base.BusinessDTO) As Boolean
        Return MyBase.InternalValidate(CType(objectToValidate, Finance.Types.Financial.IFinancialTransItem))
    End Function
End Class
End Namespace
