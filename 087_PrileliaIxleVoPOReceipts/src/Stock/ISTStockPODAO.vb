' Reads the stock record for a warehouse and product, adjusts its on-order quantity by a given
' amount, and applies receipt stock adjustments.
Namespace Stock
    Public Interface ISTStockPODAO
        Function GetData(ByVal warehouse As String, ByVal product As String) As STStockPODTO
        Sub UpdateForOrder(ByVal adjustOnOrderQtyBy As Double, ByVal warehouse As String, ByVal product As String)
        Sub UpdateForReceipt(ByVal receiptStockAdjust As ReceiptStockAdjustDTO)
    End Interface
End Namespace
