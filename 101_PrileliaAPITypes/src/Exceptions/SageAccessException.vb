Namespace Exceptions

    ''' <summary>
    ''' Raised when the connection to the accounting system or one of its companies is refused.
    ''' </summary>
    Public Class SageAccessException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

    End Class

End Namespace
