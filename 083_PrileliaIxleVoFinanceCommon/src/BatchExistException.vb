''' <summary>
''' Exception that only passes its message to System.Exception and adds no data.
''' </summary>
Public Class BatchExistException
	Inherits Exception

	Public Sub New(ByVal message$)
		MyBase.New(message)
	End Sub

End Class
