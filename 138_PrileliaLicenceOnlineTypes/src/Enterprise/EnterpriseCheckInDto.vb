Namespace Enterprise
    ''' <summary>
    ''' One server's users for each product, under the company's id.
    ''' </summary>
    Public Class EnterpriseCheckInDto
        Public Property CompanyId As Integer
        Public Property ServerId As String
        Public Property UserList As List(Of EnterpriseProductDto)
    End Class
End Namespace
