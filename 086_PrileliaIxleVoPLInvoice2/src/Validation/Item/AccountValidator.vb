' Inherits the shared supplier-account validation unchanged and adds nothing of its own.
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item

Namespace Validation.Item
	<Serializable()> _
	Public Class AccountValidator
		Inherits ValidSupplierNew

	End Class
End Namespace
