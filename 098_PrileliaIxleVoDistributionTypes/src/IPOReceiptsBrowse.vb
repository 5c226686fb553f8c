' WCF browse contract that extends IDistributionBrowseAPI with warehouse bin, supplier and
' purchase order lookups used while receiving goods. Every operation requires
' CompanyPermissionRequired, and none is marked for caching.
Imports System.ServiceModel
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders
Imports Prilelia.IxleVo.Distribution.Types.Receipts
Imports Prilelia.IxleVo.Distribution.Types.Stock
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account

<ServiceContract([Namespace]:="http://www.contracts.example/IxleVo")>
<ServiceKnownType(GetType(POReceiptBaseDTO))>
Public Interface IPOReceiptsBrowse
  Inherits IDistributionBrowseAPI

#Region "added from Order Browse"

  ' Get Bins for warehouse to scan against
  <OperationContract>
  <CompanyPermissionRequired>
  Function GetBinsForWarehouse(ByVal warehouse As String) As List(Of STBinDTO)

#End Region

  ''' <summary>
  ''' Returns AccountDownloadDTO items, while GetSuppliersList returns SupplierDTO items for only
  ''' the keys passed in.
  ''' </summary>
  <OperationContract>
  <CompanyPermissionRequired>
  Function GetSupplierss() As List(Of AccountDownloadDTO)

  <OperationContract>
  <CompanyPermissionRequired>
  Function GetSuppliersList(ByVal keys As List(Of String)) As List(Of SupplierDTO)

  ''' <summary>
  ''' This operation and GetPOBrowseDetailsForPO both return POOrderBrowseDTO rows filtered by
  ''' lineTypes; one filters by supplier, the other by a single order number.
  ''' </summary>
  <OperationContract>
  <CompanyPermissionRequired>
  Function GetPurchaseOrdersForBrowse(ByVal supplier As String, lineTypes() As String) As List(Of POOrderBrowseDTO)

  <OperationContract>
  <CompanyPermissionRequired>
  Function GetPOBrowseDetailsForPO(ByVal poNumber As String, lineTypes() As String) As List(Of POOrderBrowseDTO)

#Region "Functions remain from base browse"

  ''' <summary>
  ''' Returns IList rather than List and filters by status instead of line types.
  ''' </summary>
  <OperationContract>
  <CompanyPermissionRequired>
  Function GetPurchaseOrders(ByVal supplier As String, ByVal status As String) As IList(Of POOrderBrowseDTO)

#End Region

End Interface
