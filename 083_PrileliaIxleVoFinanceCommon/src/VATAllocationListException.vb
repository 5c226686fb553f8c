' A ServiceException subtype whose only constructor passes the message to the base.
Imports Prilelia.API.Framework.Exceptions
Imports Prilelia.API.Types.Exceptions.ExceptionCode

Public Class VATAllocationListException : Inherits ServiceException
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class
