Namespace Validation.Detail
	'25/10/06 This is SERVER SPECIFIC requirement as the base validator is incorrect for NL 
	'and should be corrected when WL and the other products are brought across.
	''' <summary>
	''' This validator was written for NL to prevent an error arising if there is a VAT difference 
	''' that is posted in currency. This difference should never be in currency.
	''' As an anomoly this is here rather than in GLs code. If it belongs anywhere it is in GLs code
	''' </summary>
	Public Class ForceAccountCurrencyToBase
		Inherits JournalDetailValidator

		''' <summary>
		''' This check never fails. CurrencyValue is always replaced by LocalValue, even when
		''' LocalValue is Nothing, so any currency amount on the line is dropped.
		''' </summary>
		Protected Overrides Function InternalValidate(ByVal transDetail As Finance.Types.GL.NLJournalDetailDTO) As Boolean
			transDetail.CurrencyValue = transDetail.LocalValue
			Return True
		End Function
	End Class
End Namespace
