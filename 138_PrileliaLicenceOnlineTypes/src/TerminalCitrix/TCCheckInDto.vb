' Carries one check-in's server ID, company ID and client name.
Namespace TerminalCitrix
    Public Class TCCheckInDto
        Public Property ServerId As String
        Public Property CompanyId As Integer
        Public Property ClientName As String
    End Class
End Namespace
