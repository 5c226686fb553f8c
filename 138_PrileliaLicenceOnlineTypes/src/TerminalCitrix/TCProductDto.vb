' Pairs a product code with client names and a non-nullable expiry date.
Namespace TerminalCitrix
    Public Class TCProductDto
        Public Property ProductCode As String
        Public Property ClientNames As List(Of String)
        Public Property ExpiryDate As Date
    End Class
End Namespace
