' Exception types for the storage layer: a base type, a subtype for a missing item that Store
' catches to supply a default, and one for a failed directory creation.
Namespace Common.Storage

    Public Class StorageException
        Inherits Exception

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class StorageNotExistException
        Inherits StorageException

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class StorageDirectoryCreationException
        Inherits StorageException

        ''' <summary>
        ''' Only the inner exception's message text is kept, copied into this message beside the
        ''' directory.
        ''' </summary>
        Public Sub New(ByVal directory As String, ByVal innerException As Exception)
            MyBase.New(String.Format("Error creating directory ${0} - ${1}", directory, innerException.Message))
        End Sub
    End Class

End Namespace
