' Checks a customer's delivery method against a code table and reports a warning-type message when
' the method isn't found. A blank method passes without any lookup.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.Data
Imports Prilelia.API.Common.Validation

Public Class DeliveryMethodValidator
	Inherits MasterDTOWarningValidatorBase(Of CustomerDTO) 

	#Region " Manager "

	#End Region

	#Region " DAO's "

	Private _CECenacodeDAO As ICECenacodeDAO

	''' <summary>
	''' Must be set before validating a customer with a non-blank delivery method, because
	''' InternalValidate calls it directly.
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

	Protected  Overrides Function InternalValidate(objectToValidate As CustomerDTO) As Boolean

		' Set before the check so that any message added below can include the value that failed.
		MessageParameters = {
			objectToValidate.DeliveryMethod
		}.ToList

		' Nothing, empty or whitespace-only values skip the lookup and return True.
		If Not String.IsNullOrWhiteSpace(objectToValidate.DeliveryMethod) Then
			' Looks up the value under key "002". A Nothing result means no entry exists, which
			' adds the message and fails.
			If CECenacodeDAO.GetData("002", objectToValidate.DeliveryMethod) Is Nothing Then
				AddMessage("DeliveryMethodValidatorException.InvalidDeliveryMethod")
				Return False
			End If
		End If
		Return True
	End Function

	Protected Overrides ReadOnly Property PropertiesValidated As List(Of String) = {
		"DeliveryMethod"
	}.ToList

	#End Region

End Class
