Imports Prilelia.IxleVo.Common.Types.Data.Master
Imports Prilelia.DTO.Base.Attributes

Namespace Data


	''' <summary>
	''' A collection of DTO property names keyed against the DB field name used in load and save operations. Speeds process
	''' and make methods more generic
	''' </summary>
	''' <remarks></remarks>
	Public Class DTOToDBBindings
		Inherits System.Collections.ObjectModel.KeyedCollection(Of String, DTOBinding)

		''' <summary>
		''' Retruns a list of tables from binding definitions. Used by update process
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetTables() As List(Of String)
			' Uses only each binding's own DBTable, not its secondary tables. A binding with no
			' table adds Nothing to the list.
			Return (From x In Me Select x.DBTable).Distinct.ToList
		End Function


		Public ReadOnly Property SpecialTableProperties As New Dictionary(Of String, DTOBindingMode)

		Public Overloads Sub Add(dtoProp As String, dbField As String)
			MyBase.Add(New DTOBinding(dtoProp, dbField))
		End Sub

		Public Overloads Sub Add(dtoProp As String, dbField As String, secondaries As List(Of DTOBinding))
			MyBase.Add(New DTOBinding(dtoProp, dbField, New List(Of DTOBindingField)(secondaries)))
		End Sub

		Public Overloads Sub Add(dtoProp As String, dbField As String, ByVal ParamArray secondaryTables As String())
			MyBase.Add(New DTOBinding(dtoProp, dbField, secondaryTables))
		End Sub

		''' <summary>
		''' Changes DBTable on the binding objects themselves, so the source collection sees the new
		''' table too. A property name already present throws ArgumentException.
		''' </summary>
		Public Sub AddForGroup(tableName As String, bindings As DTOToDBBindings)
			For Each binding In bindings
				binding.DBTable = tableName
				MyBase.Add(binding)
			Next
		End Sub


		Public Function GetForProperty(propName As String) As DTOBinding
			' Returns Nothing for an unknown property instead of letting Item throw
			' KeyNotFoundException.
			If Not Contains(propName) Then Return Nothing

			Return MyBase.Item(propName)
		End Function

		''' <summary>
		''' Extracts PropertyName as key in keyed list
		''' </summary>
		''' <param name="item"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Protected Overrides Function GetKeyForItem(item As DTOBinding) As String
			' The key is the DTO property name, compared case-sensitively. Adding a second binding
			' for the same property throws ArgumentException.
			Return item.DTOPropertyName
		End Function

	End Class

End Namespace
