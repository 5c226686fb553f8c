' Maps database rows into DTOs and describes how DTO properties bind to database fields. DTOMapper
' is a Spring row-mapping callback: for each row it creates a fresh T and passes the reader to the
' shared DBHelper to fill it. DTOBinding extends a single field binding with the DTO property name
' and optional secondary bindings, and its constructors differ only in which of table, mode and
' converter they set.
Imports Prilelia.IxleVo.Common.Types.Data.Master
Imports Prilelia.DTO.Base.Attributes

Namespace Data

	''' <summary>
	''' A DTOMapper reads a row from a DTO based reader and uses it to create a DTO of type T
	''' </summary>
	''' <remarks></remarks>
	Public Class DTOMapper(Of T As {New, SageBusinessDTO})
		Implements Spring.Data.Generic.IRowMapper(Of T)

		Private Property DbHelper As DBHelper(Of T)

		Public Sub New(helper As DBHelper(Of T))
			Me.DbHelper = helper
		End Sub

		Public Overridable Function MapRow(ByVal reader As System.Data.IDataReader, ByVal rowNum As Integer) As T Implements Spring.Data.Generic.IRowMapper(Of T).MapRow

			' DirectCast requires the reader to actually be a NullMappingDataReader; any other
			' reader type throws InvalidCastException before a DTO is created.
			Dim dr As Prilelia.API.Framework.Data.NullMappingDataReader = DirectCast(reader, Prilelia.API.Framework.Data.NullMappingDataReader)

			'Create a new dto instance
			Dim dto As New T()

			'Populate it!
			Me.DbHelper.PopulateDTO(dto, dr)

			'Want them back
			Return dto

		End Function

	End Class

	Public Class DTOBinding
		Inherits DTOBindingField

		Public Property DTOPropertyName As String


		''' <summary>
		''' The list is created with the object, so constructors append to it; bindings made without
		''' secondaries keep an empty list, never Nothing.
		''' </summary>
		Public ReadOnly Property SecondaryBindings As New List(Of DTOBindingField)

		Public Sub New(dtoPropertyName As String, dbFieldName As String)
			Me.DTOPropertyName = dtoPropertyName
			Me.DBFieldName = dbFieldName
		End Sub

		Public Sub New(dtoPropertyName As String, dbFieldName As String, secondaryBindings As List(Of DTOBindingField))
			Me.New(dtoPropertyName, dbFieldName)
			' The items are copied into this object's own list, so later adds or removes on the
			' caller's list are not seen here.
			Me.SecondaryBindings.AddRange(secondaryBindings)
		End Sub

		Public Sub New(dtoPropertyName As String, dbFieldName As String, secondaryTables As String())
			Me.New(dtoPropertyName, dbFieldName)
			For Each table In secondaryTables
				' This creates one secondary binding per table, each reusing the primary field
				' name. For example, tables {"a","b"} with field "nm" give two secondaries, both
				' on field nm.
				SecondaryBindings.Add(New DTOBindingField() With {.DBFieldName = dbFieldName, .DBTable = table})
			Next
		End Sub


		Public Sub New(dtoPropertyName As String, dbFieldName As String, dbtable As String)
			Me.DTOPropertyName = dtoPropertyName
			Me.DBFieldName = dbFieldName
			Me.DBTable = dbtable
		End Sub

		Public Sub New(dtoPropertyName As String, dbFieldName As String, mode As DTOBindingMode)
			Me.DTOPropertyName = dtoPropertyName
			Me.DBFieldName = dbFieldName
			Me.Mode = mode
		End Sub

		Public Sub New(dtoPropertyName As String, dbFieldName As String, dbtable As String, mode As DTOBindingMode)
			Me.DTOPropertyName = dtoPropertyName
			Me.DBFieldName = dbFieldName
			Me.DBTable = dbtable
			Me.Mode = mode
		End Sub

		Public Sub New(dtoPropertyName As String, dbFieldName As String, dbTable As String, binder As ConversionBinder)
			Me.DTOPropertyName = dtoPropertyName
			Me.DBFieldName = dbFieldName
			Me.DBTable = dbTable
			Me.ConversionBinder = binder
		End Sub

		Public Sub New(dtoPropertyName As String, dbFieldName As String, binder As ConversionBinder)
			Me.DTOPropertyName = dtoPropertyName
			Me.DBFieldName = dbFieldName
			Me.ConversionBinder = binder
		End Sub

	End Class

End Namespace
