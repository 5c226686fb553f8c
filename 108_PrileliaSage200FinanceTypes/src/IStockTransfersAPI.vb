' Stock transfer contract with lookups of warehouses, bins, stock items, stock units, transfer
' details and traceable type, plus printing. A warehouse name and stock code feed GetBins. Source
' and target warehouse and bin names feed GetStockItems.
Imports Prilelia.DTO.Base
Imports System.ServiceModel
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.StockTransfer

<ServiceContract(Namespace:="http://www.erpservices.example/IxleVo"), ServiceKnownType(GetType(Server.Types.StockTransfer.StockTransferBaseDTO))>
Public Interface IStockTransfersAPI
    Inherits Sage200.Types.Interfaces.IS200BusinessAPI


    <OperationContract>
    <CompanyPermissionRequired>
    Function GetWarehouses() As List(Of StockTransfer.WarehouseBrowseDTO)


    ''' <summary>
    ''' WCF needs a unique name for each operation, so this overload of GetWarehouses is published
    ''' as GetWarehousesByStockCode.
    ''' </summary>
    <OperationContract(Name:="GetWarehousesByStockCode")>
    <CompanyPermissionRequired>
    Function GetWarehouses(stockCode As String) As List(Of StockTransfer.WarehouseBrowseDTO)


    <OperationContract>
    <CompanyPermissionRequired>
    Function GetBins(warehouseName As String, stockCode As String) As List(Of StockTransfer.BinBrowseDTO)

    <OperationContract>
    <CompanyPermissionRequired>
    Function GetStockItems(fromWarehouse As String, fromBin As String, toWarehouse As String, toBin As String) As List(Of Server.Types.StockItemBrowseDTO)

    ''' <summary>
    ''' Takes the item's numeric primary key, whereas the other calls here identify stock by its
    ''' code string.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    Function GetStockUnit(stockItemPrimaryKey As Long) As String

    <OperationContract>
    <CompanyPermissionRequired>
    Function GetDetails(stockCode As String, warehouse As String, bin As String) As List(Of StockTransferDetailDTO)

    <OperationContract>
    <CompanyPermissionRequired>
    Function GetTraceableType(stockCode As String) As TraceableType

    <OperationContract>
    <CompanyPermissionRequired>
    Function FindWarehouse(stockCode As String, warehouseName As String) As StockTransfer.WarehouseBrowseDTO

    ''' <summary>
    ''' Takes the layout as a string and reports its outcome only as a Boolean.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    Function PrintItems(printingCriteria As StockTransferPrintingCriteria, useLayout As String) As Boolean
End Interface
