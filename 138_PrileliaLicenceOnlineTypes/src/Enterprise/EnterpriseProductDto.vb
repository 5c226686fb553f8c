Namespace Enterprise
    ''' <summary>
    ''' A licensed enterprise module with the users assigned to it.
    ''' </summary>
    Public Class EnterpriseProductDto
        Public Property ProductCode As String
        Public Property ProductName As String
        Public Property ExpiryDate As Date
        Public Property TotalAllowedUsers As Integer
        Public Property Users As List(Of String)
    End Class
End Namespace
