Namespace Standard
    ''' <summary>
    ''' Plain data for a standard check-in: company and machine ids, computer name, the user's name
    ''' and email, and products in use.
    ''' </summary>
    Public Class StandardCheckInDto
        Public Property CompanyId As Integer
        Public Property ComputerName As String
        Public Property FirstName As String
        Public Property LastName As String
        Public Property Email As String
        Public Property MachineId As String
        Public Property ProductsInUse As List(Of String)
    End Class
End Namespace
