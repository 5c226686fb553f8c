' Service contract for browsing suppliers and customers. Both operations need company permission,
' take an active-status flag and a field list, and return rows as lists of strings.
Imports System.ServiceModel
Imports Prilelia.DTO.Base.Attributes

Namespace Browse
    <ServiceContract(Namespace:="http://www.supplier.example/IxleVo")> Public Interface ICommonBrowse

        <CompanyPermissionRequired()> <OperationContract()> Function GetSuppliersByFields(ByVal activeStatus As Boolean, ByVal fields As IEnumerable(Of String)) As List(Of List(Of String))

        <CompanyPermissionRequired()> <OperationContract()> Function GetCustomersByFields(ByVal activeStatus As Boolean, ByVal fields As IEnumerable(Of String)) As List(Of List(Of String))

    End Interface
End Namespace
