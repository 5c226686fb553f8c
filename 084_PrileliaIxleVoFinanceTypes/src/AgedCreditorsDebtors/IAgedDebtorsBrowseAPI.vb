' WCF browse contract that supplies the customer and supplier lists used by aged debtors, both
' typed as sequences of AccountBaseDTO.
Imports System.ServiceModel
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Finance.Types.Account

Namespace AgedCreditorsDebtors
<ServiceContract([Namespace]:="http://www.prilelia.example/IxleVo")>
Public Interface IAgedDebtorsBrowseAPI
    Inherits IFinanceBrowseAPI

    ''' <summary>
    ''' Customers and suppliers share the AccountBaseDTO element type, so a single consumer can
    ''' handle either result.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetCustomersData() As IEnumerable(Of AccountBaseDTO)

    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetSuppliersData() As IEnumerable(Of AccountBaseDTO)

End Interface
End Namespace
