' WCF browse contract that supplies the budget-actuals lookup lists: account codes, budgets, cost
' centres, periods and system keys. Each of its five operations carries CompanyPermissionRequired
' and CacheResultByCompany.
Imports System.ServiceModel
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace BudgetActuals
<ServiceContract([Namespace]:="http://www.prilelia.example/IxleVo")>
<ServiceKnownType(GetType(WarningMessageDTO))>
Public Interface IBudgetActualsBrowseAPI
    Inherits IFinanceBrowseAPI

    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetAccountCodes() As List(Of AccountCodeDownloadDTO)

    ''' <summary>
    ''' Returns budgets as plain strings, not DTOs.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetBudgets() As List(Of String)

    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetCostCentres() As List(Of CostCentreDownloadDTO)

    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function PeriodList() As List(Of String)

    ''' <summary>
    ''' Returns KeyValueDTO entries, whereas IExchangeRatesAPI.GetSystemKeys takes a key list and
    ''' returns a dictionary.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetSystemKeys() As List(Of KeyValueDTO)

End Interface
End Namespace
