' Narrows the base DTO comparison for updates. Only properties that carry a DTO field attribute
' and lack the DoNotUpdate flag are compared. Array and list properties are skipped by empty
' overrides, and single properties use the base comparison unchanged.
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.API.Types
Imports Prilelia.API.Framework.MetaData
Imports Prilelia.API.Framework.Validation
Imports Prilelia.API.Framework.Extensions

Namespace Data

	''' <summary>
	''' Specialist comparer for use in DTOUpdater
	''' </summary>
	''' <remarks></remarks>
	Public Class DTOUpdateComparer
		Inherits Prilelia.API.Framework.MetaData.DTOComparer

		''' <summary>
		''' Skips properties without a DTO field attribute or marked DoNotUpdate
		''' </summary>
		''' <param name="propAttrInf"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Protected Overrides Function DoNotCompare(ByVal propAttrInf As PropsAndAttributesDTO) As Boolean

			Dim propertyname As String = propAttrInf.PropInfo.Name

			' Returning True excludes the property, so a property with no field attribute, or one
			' flagged DoNotUpdate, never appears in the results.
			Return propAttrInf.DTOFieldAttr Is Nothing OrElse propAttrInf.DTOFieldAttr.SpecialProperties.HasFlag(SpecialProperties.DoNotUpdate)

		End Function

		''' <summary>
		''' The body is empty, so differences inside array or list properties add nothing to the
		''' results.
		''' </summary>
		Protected Overrides Sub CompareArray(ByVal results As DTOCompareResults, ByVal dtoExisting As Object, ByVal dtoNew As Object, ByVal objectStack As List(Of String), ByVal propInfAttr As PropsAndAttributesDTO)
		End Sub

		Protected Overrides Sub CompareList(ByVal results As DTOCompareResults, ByVal dtoExisting As Object, ByVal dtoNew As Object, ByVal objectStack As List(Of String), ByVal propInfAttr As PropsAndAttributesDTO)
		End Sub

		Protected Overrides Sub CompareProperty(Of T)(ByVal results As DTOCompareResults, ByVal dtoExisting As T, ByVal dtoNew As T, ByVal objectStack As List(Of String), ByVal propAttrInf As PropsAndAttributesDTO)
			MyBase.CompareProperty(results, dtoExisting, dtoNew, objectStack, propAttrInf)

		End Sub

	End Class

End Namespace
