''' <summary>
''' Each of the eight concrete classes binds one numbered Alternatives property of StockDTO (03 to
''' 10) to the shared ValidateAlternative check in AlternativesValidatorBase, and supplies its
''' number through Index. A null or whitespace value passes. Otherwise the first two characters and
''' the next up to twenty are passed to WarehouseProductDAO.GetData; for example "01WIDGET" is
''' looked up as "01" and "WIDGET", while "AB" gives "AB" and an empty string. A Nothing result adds
''' InvalidAlternative with the index and the raw value, and returns False. WarehouseProductDAO must
''' be assigned before a non-blank value is checked. PropertiesValidated formats Index with "D2", so
''' 3 yields "Alternatives03".
''' </summary>
Public Class AlternativesValidator3
	Inherits AlternativesValidatorBase

	Private _Index As Integer = 3

	Protected Overrides Function InternalValidate(objectToValidate As Distribution.Types.ST.StockDTO) As Boolean
		Return ValidateAlternative(objectToValidate.Alternatives03)
	End Function

	Protected Overrides ReadOnly Property Index As Integer
		Get
			Return _Index
		End Get
	End Property

End Class


Public Class AlternativesValidator4
	Inherits AlternativesValidatorBase

	Private _Index As Integer = 4

	Protected Overrides Function InternalValidate(objectToValidate As Distribution.Types.ST.StockDTO) As Boolean
		Return ValidateAlternative(objectToValidate.Alternatives04)
	End Function

	Protected Overrides ReadOnly Property Index As Integer
		Get
			Return _Index
		End Get
	End Property

End Class

Public Class AlternativesValidator5
	Inherits AlternativesValidatorBase

	Private _Index As Integer = 5

	Protected Overrides Function InternalValidate(objectToValidate As Distribution.Types.ST.StockDTO) As Boolean
		Return ValidateAlternative(objectToValidate.Alternatives05)
	End Function

	Protected Overrides ReadOnly Property Index As Integer
		Get
			Return _Index
		End Get
	End Property

End Class

Public Class AlternativesValidator6
	Inherits AlternativesValidatorBase

	Private _Index As Integer = 6

	Protected Overrides Function InternalValidate(objectToValidate As Distribution.Types.ST.StockDTO) As Boolean
		Return ValidateAlternative(objectToValidate.Alternatives06)
	End Function

	Protected Overrides ReadOnly Property Index As Integer
		Get
			Return _Index
		End Get
	End Property

End Class


Public Class AlternativesValidator7
	Inherits AlternativesValidatorBase

	Private _Index As Integer = 7

	Protected Overrides Function InternalValidate(objectToValidate As Distribution.Types.ST.StockDTO) As Boolean
		Return ValidateAlternative(objectToValidate.Alternatives07)
	End Function

	Protected Overrides ReadOnly Property Index As Integer
		Get
			Return _Index
		End Get
	End Property

End Class


Public Class AlternativesValidator8
	Inherits AlternativesValidatorBase

	Private _Index As Integer = 8

	Protected Overrides Function InternalValidate(objectToValidate As Distribution.Types.ST.StockDTO) As Boolean
		Return ValidateAlternative(objectToValidate.Alternatives08)
	End Function

	Protected Overrides ReadOnly Property Index As Integer
		Get
			Return _Index
		End Get
	End Property

End Class


Public Class AlternativesValidator9
	Inherits AlternativesValidatorBase

	Private _Index As Integer = 9

	Protected Overrides Function InternalValidate(objectToValidate As Distribution.Types.ST.StockDTO) As Boolean
		Return ValidateAlternative(objectToValidate.Alternatives09)
	End Function

	Protected Overrides ReadOnly Property Index As Integer
		Get
			Return _Index
		End Get
	End Property

End Class


Public Class AlternativesValidator10
	Inherits AlternativesValidatorBase

	Private _Index As Integer = 10

	Protected Overrides Function InternalValidate(objectToValidate As Distribution.Types.ST.StockDTO) As Boolean
		Return ValidateAlternative(objectToValidate.Alternatives10)
	End Function

	Protected Overrides ReadOnly Property Index As Integer
		Get
			Return _Index
		End Get
	End Property

End Class


Public MustInherit Class AlternativesValidatorBase
	Inherits Common.Validation.MasterDTOValidatorBase(Of Distribution.Types.ST.StockDTO)

	Public Property WarehouseProductDAO As Finance.Common.Data.IWarehouseProductDAO

	Protected MustOverride ReadOnly Property Index As Integer

	Protected Overridable Function ValidateAlternative(ByVal alternative As String) As Boolean
		If String.IsNullOrWhiteSpace(alternative) = False Then

			If WarehouseProductDAO.GetData(Mid(alternative, 1, 2), Mid(alternative, 3, 20)) Is Nothing Then
				' Stock code not found (invalid)
				AddMessage("AlternativesValidatorException.InvalidAlternative", {Me.Index.ToString, alternative})
				Return False
			End If

		End If

		Return True

	End Function


	Protected Overrides ReadOnly Property PropertiesValidated() As System.Collections.Generic.List(Of String)
		Get

			Return New String() _
			{"Alternatives" & Me.Index.ToString("D2")}.ToList

		End Get
	End Property

End Class
