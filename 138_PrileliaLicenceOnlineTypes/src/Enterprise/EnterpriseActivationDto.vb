Namespace Enterprise
    ''' <summary>
    ''' An enterprise activation covers the servers in ServerIds. ActivationExpiryDate is the
    ''' online refresh deadline and IPExpiryDate the platform licence's expiry (Nothing for none).
    ''' </summary>
    Public Class EnterpriseActivationDto
        Public Property CompanyId As Integer
        Public Property ServerIds As HashSet(Of String)
        Public Property Products As List(Of EnterpriseProductDto)
        Public Property ActivationExpiryDate As Date?
        Public Property OfflineActivationExpiryDate As Date
        Public Property IPExpiryDate As Date?
        Public Property TotalIPUsers As Integer
    End Class
End Namespace
