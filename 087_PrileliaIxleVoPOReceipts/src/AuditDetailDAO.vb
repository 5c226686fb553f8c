Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Distribution.Types.Receipts

''' <summary>
''' The receipt audit's lines (porecp2dm): one row a receipt of a batch, written once the receipt
''' is saved, with the order line it received against, the quantity and value received, and the
''' line's ordered and received quantities and status that the receipt left.
''' </summary>
Public Class AuditDetailDAO
    Inherits SageBaseDAO
    Implements IAuditDetailDAO

    Public Sub New()
        MyBase.New(SageModules.PurchaseOrderProcessing)
    End Sub

    Public Sub Save(poReceiptDTO As POReceiptDTO) Implements IAuditDetailDAO.Save
        Dim parameters = CreateDbParametersBuilder()
        With poReceiptDTO
            parameters.Create().Name("receipt_no").Type(DbType.String).Value(.POReceiptBatchDTO.TransactionNo)
            parameters.Create().Name("order_no").Type(DbType.String).Value(.PONumber)
            parameters.Create().Name("order_line_no").Type(DbType.String).Value(.PODetail.OrderLineNoData)
            parameters.Create().Name("qty_received").Type(DbType.Double).Value(.TotalQtyReceived.Transaction.GetValueOrDefault(0))
            parameters.Create().Name("receipt_value").Type(DbType.Double).Value(.Receiptvalue.BaseValue)
            parameters.Create().Name("line_qty_ordered").Type(DbType.Double).Value(.PODetail.QtyOrdered.Transaction.GetValueOrDefault(0))
            parameters.Create().Name("line_qty_received").Type(DbType.Double).Value(.PODetail.QtyReceived.Transaction.GetValueOrDefault(0))
            parameters.Create().Name("line_status").Type(DbType.String).Value(If(.PODetail.Status, ""))
        End With
        AdoTemplate.ExecuteNonQuery(CommandType.Text, "insert into " & FullTableName("porecp2dm") &
            " (receipt_no, order_no, order_line_no, qty_received, receipt_value, line_qty_ordered, line_qty_received, line_status)" &
            " values (@receipt_no, @order_no, @order_line_no, @qty_received, @receipt_value, @line_qty_ordered, @line_qty_received, @line_status)",
            parameters.GetParameters())
    End Sub
End Class
