' WCF customer contract built on the generic account operations, adding a permission-marked lookup
' that returns customers for a list of keys.
Imports System.ServiceModel
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Finance.Types.Data

<ServiceKnownType(GetType(Account.CustomerBaseDTO))>
<ServiceContract([Namespace]:="http://www.prilelia.example/IxleVo")>
Public Interface ICustomerAPI
    Inherits Account.IAccountAPI(Of CustomerDTO)

    <OperationContract>
    <CompanyPermissionRequired>
    Function GetCustomers(keyList As List(Of String)) As List(Of CustomerDTO)

End Interface
