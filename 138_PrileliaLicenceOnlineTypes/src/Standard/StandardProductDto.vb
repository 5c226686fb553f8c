Namespace Standard
    ''' <summary>
    ''' One product in a standard activation: its code, expiry date, demo flag, and whether remote
    ''' desktop or virtual machines are allowed.
    ''' </summary>
    Public Class StandardProductDto
        Public Property ProductCode As String
        Public Property ExpiryDate As Date
        Public Property IsDemo As Boolean
        Public Property AllowRemoteDesktop As Boolean
        Public Property AllowVirtualMachine As Boolean
    End Class
End Namespace
