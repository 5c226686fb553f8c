' Holds one SQL text fragment as a settable value, and shares a single row-count query string.
Namespace QueryBuilder
	Public Class SqlLiteral
		Public Shared StatementRowsAffected As String = "SELECT @@ROWCOUNT"
		Private _value As String
		Public Property Value() As String
			Set(ByVal Value As String)
				_value = Value
			End Set
			Get
				Return _value
			End Get
		End Property
		Public Sub New( _
	  ByVal value As String)
			_value = value
		End Sub
	End Class
End Namespace
