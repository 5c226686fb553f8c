' Customises the base totals-and-VAT calculation: totals are reset unless the CODPLRET policy is
' YES; unset counts as NO.
Imports Prilelia.IxleVo.Common.Types.CS
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.PostDetails

Namespace Validation.PostDetails
	Public Class PLCalculateTotalsAndVAT
		Inherits CalculateTotalsAndVATNew

		Protected Overrides Function ResetTotals() As Boolean
			Return CType(SageConfig, IPolicy).GetString("CODPLRET", "NO") <> "YES"
		End Function

	End Class
End Namespace
