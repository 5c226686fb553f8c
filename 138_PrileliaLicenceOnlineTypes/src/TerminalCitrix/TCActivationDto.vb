' Holds a company's activation: unique server IDs, its products, and an optional overall expiry
' date.
Namespace TerminalCitrix
    Public Class TCActivationDto
        Public Property CompanyId As Integer
        Public Property ServerIds As HashSet(Of String)
        Public Property Products As List(Of TCProductDto)
        Public Property ActivationExpiryDate As Date?
    End Class
End Namespace
