' WCF contract for purchase order receipts that reads orders by number or lists open orders.
' ServiceKnownType lets POReceiptBaseDTO and WarningMessageDTO instances serialize where a base
' type is declared.
Imports System.ServiceModel
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders
Imports Prilelia.IxleVo.Distribution.Types.Receipts

<ServiceContract([Namespace]:="http://www.contracts.example/IxleVo")>
<ServiceKnownType(GetType(POReceiptBaseDTO))>
<ServiceKnownType(GetType(WarningMessageDTO))>
Public Interface IPOReceiptsAPI
  Inherits IBusinessAPI

  ' Get order details to validate against line items
  <OperationContract>
  <CompanyPermissionRequired>
  Function GetOrder(ByVal poNumber As String, ByVal Optional lines() As Integer = Nothing) As POOrderDTO

  <OperationContract>
  <CompanyPermissionRequired>
  Function GetOpenOrdersAndDetails(ByVal limitToSupplier As String, lineTypes() As String) As List(Of POOrderDTO)

  ' Return and confirm the status of the document from and 
  <OperationContract>
  <CompanyPermissionRequired>
  Function ValidateOrder(ByVal poNumber As String, ByVal Optional lines() As Integer = Nothing) As POOrderDTO

End Interface
