''' <summary>
''' Holds a user's details; by default it subscribes to emails, starts with an empty, non-null
''' product list and sets IsTerminalCitrix False.
''' </summary>
Public Class UserInfo
    Public Property FirstName As String
    Public Property LastName As String
    Public Property SubscribeToEmails As Boolean = True
    Public Property Email As String
    Public Property InstalledProducts As List(Of InstalledProductDto) = New List(Of InstalledProductDto)
    Public Property CompanyId As Integer
    Public Property IsTerminalCitrix As Boolean = False
End Class
