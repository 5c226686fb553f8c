' Carries one named database parameter with its value, DbType and string length; the shorter
' constructors leave DBType at the enum's default value, StringLength at 0, and the shortest also
' leaves Value as Nothing.
Imports Prilelia.DTO.Attributes


Namespace Data
	Public Class DBParamAndValueDTO


		Public Property FieldName As String


		Public Property Value As Object


		Public Property DBType As System.Data.DbType


		Public Property StringLength As Integer = 0

		Public Sub New(fieldName As String, dbType As System.Data.DbType, stringLength As Integer, value As Object)

			Me.FieldName = fieldName
			Me.DBType = dbType
			Me.StringLength = stringLength
			Me.Value = value

		End Sub

		Public Sub New(fieldName As String, value As Object)

			Me.FieldName = fieldName
			Me.Value = value

		End Sub

		Public Sub New(fieldName As String)

			Me.FieldName = fieldName


		End Sub
	End Class
End Namespace
