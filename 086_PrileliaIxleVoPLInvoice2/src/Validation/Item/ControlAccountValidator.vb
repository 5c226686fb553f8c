' Reuses the base control-account check, supplying the type code it works with.
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item

Namespace Validation.Item
	<Serializable()> _
	Public Class ControlAccountValidator
		Inherits ControlAccountBaseValidatorNew

		''' <summary>
		''' Hands the fixed code "P" to the base check.
		''' </summary>
		Protected Overrides ReadOnly Property Type As String
			Get
				Return "P"
			End Get
		End Property

	End Class
End Namespace
