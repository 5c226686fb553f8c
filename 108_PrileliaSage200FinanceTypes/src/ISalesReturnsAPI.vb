' Sales returns contract on the shared sales order base. Both calls take OrderDataServiceArgs and
' return OrderDTO lists, so their results can be handled alike. ServiceKnownType adds
' SalesOrderBaseDTO to the types WCF can serialize.
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Interfaces
Imports Prilelia.DTO.Base.MetaData
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.DTO.Base.Attributes
Imports System.ServiceModel
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder


<ServiceContract(Namespace:="http://www.erpservices.example/IxleVo"), ServiceKnownType(GetType(SalesOrderBaseDTO))>
Public Interface ISalesReturnsAPI
    Inherits SalesOrder.ISOPAPIBase


    <CompanyPermissionRequired>
    <OperationContract>
    Function GetReturnsByDocumentNumbers(dataArgs As OrderDataServiceArgs) As List(Of OrderDTO)


    <CompanyPermissionRequired>
    <OperationContract>
    Function GetSalesOrderAsReturnsByDocumentNumbers(dataArgs As OrderDataServiceArgs) As List(Of OrderDTO)


End Interface
