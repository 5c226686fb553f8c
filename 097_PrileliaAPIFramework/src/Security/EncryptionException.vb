' Exception carrying only a message, visible within this assembly alone.
Namespace Security
    Friend Class EncryptionException : Inherits System.ApplicationException
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace
