' Narrows the incoming DTO to a financial transaction item and delegates the other-batch existence
' check to the base class.
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.Item
	<Serializable()> _
	Public Class PLItemExistsInOtherBatch
		Inherits ItemExistsInOtherBatchNew

		Protected Overrides Function InternalValidate(finItem As BusinessDTO) As Boolean
			' The cast throws if the DTO does not implement IFinancialTransItem.
			Dim item As IFinancialTransItem = CType(finItem, IFinancialTransItem)
			Return MyBase.InternalValidate(item)
		End Function
	End Class
End Namespace
