Option Explicit On
Namespace Prilelia.Excelerator.Sage200.Shared.Security
''' <summary>
''' Encryption error.
''' </summary>
Friend Class EncryptionException
    Inherits ApplicationException
    ''' <summary>
    ''' Carries only a message; no inner exception is kept.
    ''' </summary>
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

''' <summary>
''' Decryption error.
''' </summary>
Friend Class DecryptionException
    Inherits EncryptionException
    ''' <summary>
    ''' Derives from EncryptionException, so a Catch for EncryptionException also catches decryption
    ''' failures.
    ''' </summary>
    Public Sub New(ByVal message As [String])
        MyBase.New(message)
    End Sub
End Class

End Namespace
