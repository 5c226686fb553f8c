' Checks a customer's delivery reason against a code table through the same lookup DAO and adds a
' warning-type message when it isn't found. A blank reason passes without a lookup.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.Data

Public Class DeliveryReasonValidator
	Inherits MasterDTOWarningValidatorBase(Of CustomerDTO) 

	#Region " Manager "

	#End Region

	#Region " DAO's "

	Private _CECenacodeDAO As ICECenacodeDAO

	''' <summary>
	''' Needed whenever DeliveryReason is non-blank, since InternalValidate calls it without a
	''' check.
	''' </summary>
	Public Property CECenacodeDAO() As ICECenacodeDAO
		Get
			Return _CECenacodeDAO
		End Get
		Set(ByVal value As ICECenacodeDAO)
			_CECenacodeDAO = value
		End Set
	End Property

	#End Region

	#Region " Constructor "

	#End Region

	#Region " Overrides "

	Protected Overrides Function InternalValidate(objectToValidate As CustomerDTO) As Boolean

		' Stores the checked value before the test so the invalid-reason message can show it.
		MessageParameters = {
			objectToValidate.DeliveryReason
		}.ToList

		' Nothing or whitespace-only reasons return True without any lookup.
		If Not String.IsNullOrWhiteSpace(objectToValidate.DeliveryReason) Then
			' Uses key "004", whereas DeliveryMethodValidator uses "002". A Nothing result means
			' the reason is unknown.
			If CECenacodeDAO.GetData("004", objectToValidate.DeliveryReason) Is Nothing Then
				AddMessage("DeliveryReasonValidatorException.InvalidDeliveryReason")
				Return False
			End If
		End If
		Return True
	End Function

	Protected Overrides ReadOnly Property PropertiesValidated As List(Of String) = {
		"DeliveryReason"
	}.ToList

	#End Region

End Class
