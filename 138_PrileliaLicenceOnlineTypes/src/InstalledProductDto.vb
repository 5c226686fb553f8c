''' <summary>
''' A product the user has installed, kept in UserInfo.InstalledProducts by product code.
''' </summary>
Public Class InstalledProductDto
    Public Property ProductCode As String
    Public Property ProductName As String
End Class
