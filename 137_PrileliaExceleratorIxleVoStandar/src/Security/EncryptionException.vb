' Defines the base encryption error, an application exception carrying only a message.
Namespace Security

    Friend Class EncryptionException
        Inherits ApplicationException

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

    End Class

End Namespace
