' Holds the table, field, mode and optional value converter for one database binding;
' ConversionBinder subclasses must supply ConvertTo, while ConvertFrom passes values through
' unchanged unless overridden.
Imports Prilelia.IxleVo.Common.Types.Data.Master
Imports Prilelia.DTO.Base.Attributes

Namespace Data


	''' <summary>
	''' Defines a DB binding from for update use
	''' </summary>
	''' <remarks></remarks>
	Public Class DTOBindingField

		Public Property DBTable As String

		Public Property DBFieldName As String

		Public Property Mode As DTOBindingMode


		Public Property ConversionBinder As ConversionBinder

	End Class

	Public MustInherit Class ConversionBinder

		Public Overridable Function ConvertFrom(ByVal value As Object) As Object
			Return value
		End Function

		Public MustOverride Function ConvertTo(ByVal value As Object) As Object

	End Class

End Namespace
