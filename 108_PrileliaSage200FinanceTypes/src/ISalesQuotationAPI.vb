' Sales quotation contract on the shared sales order base that adds opportunity lookups and
' quote-to-order conversion. A client can list an account's opportunities, fetch one by id, read
' its quotes filtered by OrderStatusFetchEnum and resolve its customer.
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core
Imports Prilelia.Sage200.Finance.Server.Types

Imports System.ServiceModel

Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header

<ServiceContract(Namespace:="http://www.erpservices.example/IxleVo"), ServiceKnownType(GetType(SalesOrderBaseDTO))>
Public Interface ISalesQuotationAPI
    Inherits SalesOrder.ISOPAPIBase

    ''' <summary>
    ''' The argument is typed as the IMainBusinessObject interface, so the object sent must be a
    ''' concrete type the serializer knows, such as SalesOrderBaseDTO named in ServiceKnownType.
    ''' </summary>
    <Attributes.CompanyPermissionRequired>
    <OperationContract>
    Function ConvertQuoteToOrder(batchDTO As IMainBusinessObject) As MainBusinessDTO


    <CompanyPermissionRequired>
    <OperationContract>
    Function GetSalesQuotesByOpportunity(salesOrderStatusFetchEnum As OrderStatusFetchEnum, opportunityId As Int32) As List(Of QuotationDTO)

    <CompanyPermissionRequired>
    <OperationContract>
    Function GetOpportunities(account As String) As List(Of OpportunityDTO)

    <CompanyPermissionRequired>
    <OperationContract>
    Function FetchCustomerFromOpportunity(opportunity As OpportunityDTO) As CustomerBrowseDTO

    <CompanyPermissionRequired>
    <OperationContract>
    Function GetTeams() As List(Of CodeAndNameDTO)

    <CompanyPermissionRequired>
    <OperationContract>
    Function GetOpportunity(id As Int32) As OpportunityDTO
End Interface
