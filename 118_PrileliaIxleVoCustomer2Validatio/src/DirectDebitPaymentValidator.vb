' Accepts the customer's direct-debit field only when it is blank or, after trailing spaces are
' removed, exactly "D". Anything else adds a warning-type message.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Data

Public Class DirectDebitPaymentValidator
	Inherits MasterDTOWarningValidatorBase(Of CustomerDTO)

	#Region " Manager "

	#End Region

	#Region " DAO's "

	#End Region

	#Region " Constructor "

	#End Region

	''' <summary>
	''' Only trailing padding is removed. So "D  " passes, while " D" or "X" adds the message and
	''' returns False. Unlike the code-table validators, no MessageParameters are set here.
	''' </summary>
	Protected Overrides Function InternalValidate(objectToValidate As CustomerDTO) As Boolean

		'Only DirectDebit can be empty or contain a valid value for IsDirectDebit which is 'D'
		If (Not String.IsNullOrWhiteSpace(objectToValidate.DirectDebit)) AndAlso (objectToValidate.DirectDebit.TrimEnd <> "D") Then
			AddMessage("DirectDebitPaymentValidatorException.InvalidDirectDebitPayment")
			Return False
		Else
			Return True
		End If
	End Function

	Protected Overrides ReadOnly Property PropertiesValidated As List(Of String) = {
				"DirectDebit"
			}.ToList

End Class
