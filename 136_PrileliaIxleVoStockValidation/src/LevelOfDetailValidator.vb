''' <summary>
''' This Validator checks the Master File LevelOfDetail Property.
''' </summary>
Public Class LevelOfDetailValidator
	Inherits Prilelia.IxleVo.Common.Validation.MasterDTOValidatorBase(Of Prilelia.IxleVo.Distribution.Types.ST.StockDTO)

	''' <summary>
	''' Blank, null, T, V or N pass, with trailing spaces ignored. DefaultValuesValidator turns
	''' a blank value on new items into an empty string.
	''' </summary>
	Protected Overrides Function InternalValidate(objectToValidate As Types.ST.StockDTO) As Boolean

		' Only allow blank, 'T', 'V' or 'N' as a valid value.
		Dim stock As Prilelia.IxleVo.Distribution.Types.ST.StockDTO = objectToValidate
		With stock
			' The comparison is case-sensitive, so "t" fails.
			If Not String.IsNullOrWhiteSpace(.LevelOfDetail) AndAlso .LevelOfDetail.TrimEnd <> "T" AndAlso .LevelOfDetail.TrimEnd <> "V" AndAlso .LevelOfDetail.TrimEnd <> "N" AndAlso Not String.IsNullOrWhiteSpace(.LevelOfDetail) Then
				AddMessage("CommonValidatorException.InvalidLevelOfDetail")
				Return False
			End If
		End With

		Return True
	End Function
	Private _PropertiesValidated As List(Of String) = New String() _
			{"LevelOfDetail"}.ToList

	Protected Overrides ReadOnly Property PropertiesValidated() As System.Collections.Generic.List(Of String)
		Get
			Return _PropertiesValidated
		End Get
	End Property

End Class
