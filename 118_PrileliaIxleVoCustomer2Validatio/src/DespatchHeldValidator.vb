' Plugs the customer's despatch-held flag into the shared yes/no validator base, which does the
' checking itself. This class only supplies the message ID, the value to check and the property
' name.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.API.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.Data
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Common.Validation.Account

Public Class DespatchHeldValidator
	Inherits MasterBaseYesNoValidator(Of CustomerDTO)

	#Region " Manager "
	#End Region

	#Region " DAO's  "

	#End Region

	#Region " Constructor "

	#End Region

	Public Overrides ReadOnly Property MessageID As String
		Get
			Return "DespatchHeldValidatorException.InvalidDespatchHeldMissing"
		End Get
	End Property

	''' <summary>
	''' Default indexed property through which the base class reads the flag value from the customer
	''' being checked.
	''' </summary>
	Default Public Overloads Overrides ReadOnly Property GetCode(customer As CustomerDTO) As String
		Get
			Return customer.DespatchHeld
		End Get
	End Property

	Public Overrides ReadOnly Property PropertiesValidated As List(Of String)
		Get
			Return {
				"DespatchHeld"
			}.ToList
		End Get
	End Property

End Class
