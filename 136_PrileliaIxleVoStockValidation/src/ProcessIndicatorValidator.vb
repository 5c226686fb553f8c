''' <summary>
''' This Validator checks the Master File Process Indicator.
''' </summary>
Public Class ProcessIndicatorValidator
	Inherits Prilelia.IxleVo.Common.Validation.MasterDTOValidatorBase(Of Prilelia.IxleVo.Distribution.Types.ST.StockDTO)

	''' <summary>
	''' Checks ProcessIndicator on the StockEM child, so StockEM must not be Nothing or this
	''' throws. Blank or null passes; otherwise only Y or N is accepted.
	''' </summary>
	Protected Overrides Function InternalValidate(objectToValidate As Types.ST.StockDTO) As Boolean

		' Check the value for a valid process Indicator (only Y or N is allowed)
		With objectToValidate
			If Not String.IsNullOrWhiteSpace(.StockEM.ProcessIndicator) AndAlso (.StockEM.ProcessIndicator.TrimEnd <> "Y" AndAlso .StockEM.ProcessIndicator.TrimEnd <> "N") Then
				AddMessage("ECDetailValidatorException.InvalidProcessIndicator")
				Return False
			End If
		End With

		Return True
	End Function

	''' <summary>
	''' Uses a dotted path because the property lives on StockEM.
	''' </summary>
	Private _PropertiesValidated As List(Of String) = New String() _
			{"StockEM.ProcessIndicator"}.ToList

	Protected Overrides ReadOnly Property PropertiesValidated() As System.Collections.Generic.List(Of String)
		Get
			Return _PropertiesValidated
		End Get
	End Property

End Class
