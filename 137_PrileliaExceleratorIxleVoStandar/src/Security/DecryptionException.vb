' Defines a decryption error that handlers for the encryption exception also catch.
Namespace Security

    Friend Class DecryptionException
        Inherits EncryptionException

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

    End Class

End Namespace
