' Switches the active connection to another company, identified by its name.
Namespace Interfaces
Public Interface IChangeConnectionProvider
    Sub ChangeCompany(companyName As String)
End Interface
End Namespace
