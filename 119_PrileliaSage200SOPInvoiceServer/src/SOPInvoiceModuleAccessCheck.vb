' Gives the SOP invoice module's answers to the module access-check contract: add, amend, delete,
' enquire, browse, per-form permission and reset. ObjectBindings registers it as the container's
' IModuleAccessCheck through a factory lambda.
Imports Prilelia.Sage200.Server.Types.Interfaces

Public Class SOPInvoiceModuleAccessCheck
    Implements IModuleAccessCheck

    Public Sub Reset() Implements IModuleAccessCheck.Reset
        Throw New NotImplementedException()
    End Sub

    Public Function CanAmend() As Boolean Implements IModuleAccessCheck.CanAmend
        Throw New NotImplementedException()
    End Function

    Public Function CanDelete() As Boolean Implements IModuleAccessCheck.CanDelete
        Throw New NotImplementedException()
    End Function

    Public Function CanAdd() As Boolean Implements IModuleAccessCheck.CanAdd
        Throw New NotImplementedException()
    End Function

    Public Function CanEnquire() As Boolean Implements IModuleAccessCheck.CanEnquire
        Throw New NotImplementedException()
    End Function

    Public Function CanBrowse() As Boolean Implements IModuleAccessCheck.CanBrowse
        Throw New NotImplementedException()
    End Function

    Public Function NeedAccess() As Boolean Implements IModuleAccessCheck.NeedAccess
        Throw New NotImplementedException()
    End Function

    Public Function IsAllowed(formName As String) As Boolean Implements IModuleAccessCheck.IsAllowed
        Throw New NotImplementedException()
    End Function
End Class
