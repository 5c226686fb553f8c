''' <summary>
'''  DespatchUnitUse validator for the StockDTO.
''' </summary>
Public Class DespatchUnitUseValidator
	Inherits Prilelia.IxleVo.Common.Validation.MasterDTOValidatorBase(Of Prilelia.IxleVo.Distribution.Types.ST.StockDTO)
	Protected Overrides Function InternalValidate(objectToValidate As Types.ST.StockDTO) As Boolean
		Try
			' Sets the return value first, so a valid or blank value falls through and returns
			' True.
			InternalValidate = True

			' A blank DespatchUnitUse is allowed; only a value that is present must be P, D or B.
			If Not String.IsNullOrWhiteSpace(objectToValidate.DespatchUnitUse) Then
				' Trailing spaces are trimmed before comparing, so "D " passes but " D" fails.
				If objectToValidate.DespatchUnitUse.TrimEnd <> "P" _
					AndAlso objectToValidate.DespatchUnitUse.TrimEnd <> "D" _
					AndAlso objectToValidate.DespatchUnitUse.TrimEnd <> "B" Then

					AddMessage("DespatchUnitUseValidatorException.InvalidDespatchUnitUse")
					Return False
				End If
			End If

		Catch ex As Exception
			' Rethrows unchanged and adds no message.
			Throw
		End Try
	End Function

	Private _PropertiesValidated As List(Of String) = New String() _
		{"DespatchUnitUse"}.ToList

	Protected Overrides ReadOnly Property PropertiesValidated() As System.Collections.Generic.List(Of String)
		Get
			Return _PropertiesValidated
		End Get
	End Property
End Class
