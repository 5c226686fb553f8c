''' <summary>
''' Fails with CommonValidatorException.InvalidDescription when Description is null, empty or
''' whitespace, and otherwise passes; PropertiesValidated reports only Description, from a list
''' built once per instance.
''' </summary>
Public Class DescriptionValidator
	Inherits Prilelia.IxleVo.Common.Validation.MasterDTOValidatorBase(Of Prilelia.IxleVo.Distribution.Types.ST.StockDTO)

	Protected Overrides Function InternalValidate(objectToValidate As Types.ST.StockDTO) As Boolean

		If String.IsNullOrWhiteSpace(objectToValidate.Description) Then
			AddMessage("CommonValidatorException.InvalidDescription")
			Return False
		End If

		Return True
	End Function
	Private _PropertiesValidated As List(Of String) = New String() _
			{"Description"}.ToList

	Protected Overrides ReadOnly Property PropertiesValidated() As System.Collections.Generic.List(Of String)
		Get
			Return _PropertiesValidated
		End Get
	End Property
End Class
