Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Distribution.Types.Receipts

''' <summary>
''' The receipts of order lines (porecpm): one row a receipt, numbered within its order line (one
''' past the highest number the line holds, as POVHstDAO numbers the line's history), with its
''' transaction (GRN) number, the quantity received in transaction and stock units, the unit cost
''' and value in base currency and whether more is to come. Save returns the receipt's number.
''' </summary>
Public Class POReceiptDAO
    Inherits SageBaseDAO
    Implements IPOReceiptDAO

    Public Sub New()
        MyBase.New(SageModules.PurchaseOrderProcessing)
    End Sub

    Public Function Save(poReceiptDTO As POReceiptDTO) As Integer Implements IPOReceiptDAO.Save
        Dim parameters = CreateDbParametersBuilder()
        With poReceiptDTO
            parameters.Create().Name("order_no").Type(DbType.String).Value(.PONumber)
            parameters.Create().Name("order_line_no").Type(DbType.String).Value(.PODetail.OrderLineNoData)
            Dim last = AdoTemplate.ExecuteScalar(CommandType.Text, "select max(sequence_no) from " & FullTableName("porecpm") &
                " where order_no = @order_no and order_line_no = @order_line_no", parameters.GetParameters())
            Dim sequenceNo As Integer = If(IsDBNull(last) OrElse last Is Nothing, 0, CInt(last)) + 1

            parameters.Create().Name("sequence_no").Type(DbType.Int32).Value(sequenceNo)
            parameters.Create().Name("receipt_no").Type(DbType.String).Value(.POReceiptBatchDTO.TransactionNo)
            parameters.Create().Name("warehouse").Type(DbType.String).Value(If(.PODetail.Warehouse, ""))
            parameters.Create().Name("product").Type(DbType.String).Value(If(.PODetail.Product, ""))
            parameters.Create().Name("qty_received").Type(DbType.Double).Value(.TotalQtyReceived.Transaction.GetValueOrDefault(0))
            parameters.Create().Name("stock_qty").Type(DbType.Double).Value(.TotalQtyReceived.Stock.GetValueOrDefault(0))
            parameters.Create().Name("unit_cost").Type(DbType.Double).Value(.Receiptvalue.BaseCosts.Stock.GetValueOrDefault(0))
            parameters.Create().Name("receipt_value").Type(DbType.Double).Value(.Receiptvalue.BaseValue)
            ' An unanswered question leaves the line open, as the order line update reads it.
            parameters.Create().Name("more_to_come").Type(DbType.String).Value(If(.MoreToCome.GetValueOrDefault(True), "Y", "N"))
            AdoTemplate.ExecuteNonQuery(CommandType.Text, "insert into " & FullTableName("porecpm") &
                " (order_no, order_line_no, sequence_no, receipt_no, warehouse, product, qty_received, stock_qty, unit_cost, receipt_value, more_to_come)" &
                " values (@order_no, @order_line_no, @sequence_no, @receipt_no, @warehouse, @product, @qty_received, @stock_qty, @unit_cost, @receipt_value, @more_to_come)",
                parameters.GetParameters())
            Return sequenceNo
        End With
    End Function
End Class
