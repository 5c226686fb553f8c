Namespace Exceptions
    ''' <summary>
    ''' A business API is not set up as it must be, for example it has no licence service.
    ''' </summary>
    Public Class ServiceException
        Inherits ApplicationException

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>
    ''' The product is not licenced, or a demo licence's limits were exceeded.
    ''' </summary>
    Public Class PrileliaLicenceException
        Inherits ApplicationException

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>
    ''' A column could not be read while mapping a row; the message names the column.
    ''' </summary>
    Public Class DataMappingException
        Inherits ApplicationException

        Public Sub New(ByVal fieldName As String, ByVal innerException As Exception)
            MyBase.New("Error reading field " & fieldName, innerException)
            Me.FieldName = fieldName
        End Sub

        Public ReadOnly Property FieldName As String
    End Class
End Namespace
