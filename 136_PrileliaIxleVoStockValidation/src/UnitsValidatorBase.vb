''' <summary>
''' Three validators check the StandardBuyingUnit, StandardSellingUnits and DespatchUnits fields of
''' StockDTO, and all of them use the STUnitDDAO declared on UnitValidatorBase. Each one lets a
''' null, empty or whitespace value pass. Any other value is passed untrimmed to STUnitDDAO.GetData,
''' and a Nothing result adds that validator's own BuyingSellingUnitValidatorException message and
''' returns False. STUnitDDAO must be assigned before a non-blank value is checked. Apart from that
''' DAO, the validators share no state, and each reports only its own property name through a list
''' built once per instance.
''' </summary>
Public MustInherit Class UnitValidatorBase
	Inherits Common.Validation.MasterDTOValidatorBase(Of Distribution.Types.ST.StockDTO)

	Public Property STUnitDDAO As Distribution.Types.ST.ISTUnitDDAO

End Class


Public Class StandardBuyingUnitValidator
	Inherits UnitValidatorBase

	Protected Overrides Function InternalValidate(objectToValidate As Distribution.Types.ST.StockDTO) As Boolean
		If String.IsNullOrWhiteSpace(objectToValidate.StandardBuyingUnit) = False Then

			If STUnitDDAO.GetData(objectToValidate.StandardBuyingUnit) Is Nothing Then
				' unit not found (invalid)
				AddMessage("BuyingSellingUnitValidatorException.InvalidBuyingUnit")
				Return False
			End If

		End If

		Return True

	End Function

	Private _PropertiesValidated As List(Of String) = New String() _
			{"StandardBuyingUnit"}.ToList

	Protected Overrides ReadOnly Property PropertiesValidated() As System.Collections.Generic.List(Of String)
		Get
			Return _PropertiesValidated
		End Get
	End Property
End Class


Public Class StandardSellingUnitsValidator
	Inherits UnitValidatorBase

	Protected Overrides Function InternalValidate(objectToValidate As Distribution.Types.ST.StockDTO) As Boolean
		If String.IsNullOrWhiteSpace(objectToValidate.StandardSellingUnits) = False Then

			If STUnitDDAO.GetData(objectToValidate.StandardSellingUnits) Is Nothing Then
				' unit not found (invalid)
				AddMessage("BuyingSellingUnitValidatorException.InvalidSellingUnit")
				Return False
			End If

		End If

		Return True

	End Function

	Private _PropertiesValidated As List(Of String) = New String() _
			{"StandardSellingUnits"}.ToList

	Protected Overrides ReadOnly Property PropertiesValidated() As System.Collections.Generic.List(Of String)
		Get
			Return _PropertiesValidated
		End Get
	End Property
End Class


Public Class DespatchUnitsValidator
	Inherits UnitValidatorBase

	Protected Overrides Function InternalValidate(objectToValidate As Distribution.Types.ST.StockDTO) As Boolean
		If String.IsNullOrWhiteSpace(objectToValidate.DespatchUnits) = False Then

			If STUnitDDAO.GetData(objectToValidate.DespatchUnits) Is Nothing Then
				' unit not found (invalid)
				AddMessage("BuyingSellingUnitValidatorException.InvalidDespatchUnits")
				Return False
			End If

		End If

		Return True

	End Function

	Private _PropertiesValidated As List(Of String) = New String() _
			{"DespatchUnits"}.ToList

	Protected Overrides ReadOnly Property PropertiesValidated() As System.Collections.Generic.List(Of String)
		Get
			Return _PropertiesValidated
		End Get
	End Property
End Class
