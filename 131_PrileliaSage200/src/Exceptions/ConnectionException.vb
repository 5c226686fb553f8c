' Serializable exception for connection failures, carrying a message and the underlying exception
' as its inner exception.
Namespace Exceptions

    <Serializable()>
    Public Class ConnectionException
        Inherits Exception

        Public Sub New(ByVal message As String, ByVal ex As Exception)
            MyBase.New(message, ex)
        End Sub
    End Class

End Namespace
