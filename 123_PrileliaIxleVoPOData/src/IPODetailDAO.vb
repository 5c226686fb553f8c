' Declares the contract for purchase order detail lines. It covers reading chosen lines of an
' order, either into a POOrderDTO or as a returned list, with an optional lock flag. It also
' covers saving, deleting an order's lines, and posting receipt and invoice updates. Finally, it
' reads a line's row stamp as bytes and lists ordered quantities as POOStockDTOs.
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders
Public Interface IPODetailDAO
    Sub UpdateForInvoice(ByRef sOrderNo As String, _
                         ByRef iOrderLineNo As Integer, _
                         ByRef addInvQtyToDate As Double, _
                         ByRef addInvValueLogged As Double)
    Sub Save(ByRef oPODetailDTO As PODetailDTO)
    Sub GetOrderLines(ByRef poOrderDTO As POOrderDTO, ByVal lines() As Integer, Optional ByRef bLock As Boolean = False)
    Function GetOrderLines(ByVal orderNumber As String, _
                           ByVal lines() As Integer, _
                           Optional ByRef bLock As Boolean = False) As List(Of PODetailDTO)
    Sub DeleteForOrder(ByRef poOrderNo As String)
    Sub UpdateForReceipt(ByVal poDetailDTO As PODetailDTO)
    Function GetRowStamp(ByVal orderNo As String, ByVal lineNo As Integer) As Byte()
    Function OrderedQuantity(ByVal orderNo As String) As List(Of Distribution.Types.POOStockDTO)
End Interface
