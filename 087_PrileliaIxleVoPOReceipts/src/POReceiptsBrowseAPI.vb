' Serves the lookups used while receiving goods against purchase orders: supplier lists, the bins
' in a warehouse, and purchase order lines filtered by supplier, by order number or by header
' status. Each method hands off to a DAO. The two detail methods first set filter properties on
' the same POOrderDetailBrowseDAO and then call its fetch. Those filters are not reset afterwards,
' so each call has to set every filter it depends on.
Option Explicit On
Option Strict On

Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.POReceipts.Stock
Imports System.Linq

Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports System.Collections.Generic
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Distribution.Types.Stock
Imports Prilelia.IxleVo.POData


<CompanyPermissionRequiredAttribute()>
Public Class POReceiptsBrowseAPI
    Inherits Prilelia.IxleVo.Distribution.Common.DistributionBrowseAPI
    Implements IPOReceiptsBrowse

    ''' <summary>
    ''' These DAOs must be assigned before any method that uses them is called; calling a member on
    ''' a Nothing property throws NullReferenceException.
    ''' </summary>
    Public Property STBinDAO As ISTBinDAO
    Public Property POOrderDetailBrowseDAO As IPOOrderDetailBrowseDAO
    Public Property POOrderHeaderBrowseDAO As IPOOrderHeaderBrowseDAO

    Public Function GetSupplierss() As System.Collections.Generic.List(Of Prilelia.IxleVo.Finance.Types.Account.AccountDownloadDTO) Implements IPOReceiptsBrowse.GetSupplierss

        Return PLSupplierDAO.GetBrowseData()

    End Function

    Public Function GetSuppliersList(keys As System.Collections.Generic.List(Of String)) As System.Collections.Generic.List(Of Prilelia.IxleVo.Finance.Types.SupplierDTO) Implements IPOReceiptsBrowse.GetSuppliersList

        ' The supplier DAO is cast to the generic master-record interface so it can be fetched by
        ' key list; the cast throws InvalidCastException if the object does not implement that
        ' interface.
        Return CType(PLSupplierDAO, Prilelia.IxleVo.Common.Data.IMasterRecordDAO(Of Prilelia.IxleVo.Finance.Types.SupplierDTO)).GetData(keys).ToList()

    End Function

    Public Function GetBinsForWarehouse(warehouse As String) As System.Collections.Generic.List(Of STBinDTO) Implements IPOReceiptsBrowse.GetBinsForWarehouse

        Return STBinDAO.GetDataForWarehouse(warehouse)

    End Function


    Public Function GetPurchaseOrdersForBrowse(supplier As String, lineTypes() As String) As System.Collections.Generic.List(Of POOrderBrowseDTO) Implements IPOReceiptsBrowse.GetPurchaseOrdersForBrowse
        With POOrderDetailBrowseDAO
            ' When the POGDSREC setting is true, lines are not limited to outstanding ones.
            .LimitToOutstanding = Not SageConfig.GetBool("POGDSREC")
            .LimitToSupplier = supplier
            .LineTypes = lineTypes
            ' This must be cleared because GetPOBrowseDetailsForPO sets it on the same DAO;
            ' otherwise an order number left from an earlier call would still narrow this supplier
            ' browse.
            .LimitToPO = ""
        End With

        Return POOrderDetailBrowseDAO.GetOpenOrdersAndDetailsBrowse()

    End Function

    Public Function GetPOBrowseDetailsForPO(ponumber As String, lineTypes() As String) As System.Collections.Generic.List(Of POOrderBrowseDTO) Implements IPOReceiptsBrowse.GetPOBrowseDetailsForPO
        With POOrderDetailBrowseDAO
            .LimitToOutstanding = Not SageConfig.GetBool("POGDSREC")
            ' The supplier is cleared for the same reason: a supplier left by
            ' GetPurchaseOrdersForBrowse would otherwise also filter this single-order lookup.
            .LimitToSupplier = ""
            .LineTypes = lineTypes
            .LimitToPO = ponumber
        End With
        Return POOrderDetailBrowseDAO.GetOpenOrdersAndDetailsBrowse()
    End Function


    Public Function GetPurchaseOrders(supplier As String, status As String) As System.Collections.Generic.IList(Of POOrderBrowseDTO) Implements IPOReceiptsBrowse.GetPurchaseOrders
        With POOrderHeaderBrowseDAO
            ' The header DAO gets only these two filters, so both are set on every call.
            .Supplier = supplier
            .Status = status
        End With
        Return POOrderHeaderBrowseDAO.GetPurchaseOrders()
    End Function

End Class
