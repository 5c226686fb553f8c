''' <summary>
''' This Validator checks the ExpectedPRYield Property.
''' </summary>
Public Class ExpectedPRYieldValidator
	Inherits Prilelia.IxleVo.Common.Validation.MasterDTOValidatorBase(Of Prilelia.IxleVo.Distribution.Types.ST.StockDTO)

	Protected Overrides Function InternalValidate(ByVal stockDTO As Types.ST.StockDTO) As Boolean

		' An unset yield is allowed here; DefaultValuesValidator fills in 100 on new records.
		If Not stockDTO.ExpectedPRYield.HasValue Then
			Return True
		End If

		' Set before the check so that the failure message can show the value that was rejected.
		MessageParameters = New List(Of String)( _
		 {stockDTO.ExpectedPRYield.ToString}
		)
		' Make sure the PRYield is greater than 0
		If stockDTO.ExpectedPRYield.Value <= 0 Then
			' Zero and negative values fail.
			AddMessage("ExpectedPRYieldValidator.InvalidExpectedPRYieldValue")
			Return False
		End If

		Return True

	End Function
	Private _PropertiesValidated As List(Of String) = New String() _
			{"ExpectedPRYield"}.ToList

	Protected Overrides ReadOnly Property PropertiesValidated() As System.Collections.Generic.List(Of String)
		Get
			Return _PropertiesValidated
		End Get
	End Property

End Class
