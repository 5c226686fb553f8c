' WCF service contract for supplier accounts: it inherits the generic account operations for
' SupplierDTO and adds one lookup by a list of keys.
Imports System.ServiceModel
Imports Prilelia.DTO.Base.Attributes

Namespace Account
<ServiceContract([Namespace]:="http://www.prilelia.example/IxleVo")>
<ServiceKnownType(GetType(SupplierBaseDTO))>
Public Interface ISupplierAPI
    Inherits IAccountAPI(Of SupplierDTO)

    ''' <summary>
    ''' Resolves a whole list of keys in one call and returns the SupplierDTO results together as a
    ''' single list.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    Function GetSuppliers(keyList As List(Of String)) As List(Of SupplierDTO)

End Interface
End Namespace
