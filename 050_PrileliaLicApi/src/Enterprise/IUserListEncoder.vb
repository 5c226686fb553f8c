' Contract encoding a list of enterprise product DTOs into one string.
Imports Prilelia.Licence.Online.Types.Enterprise

Namespace Enterprise
Public Interface IUserListEncoder
    Function Encode(userList As List(Of EnterpriseProductDto)) As String
End Interface
End Namespace
