Imports Prilelia.API.Framework.Data
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders
Imports Spring.Data.Generic

''' <summary>
''' Maps a podetm row to an order line: the columns PODetailDAO writes, read back. From version
''' 6 on the row also carries its rowstamp.
''' </summary>
Public Class PODetailRowMapper
    Implements IRowMapper(Of PODetailDTO)

    ''' <summary>
    ''' Fixed for the mapper's life; it decides whether the rowstamp column is read.
    ''' </summary>
    Private ReadOnly _sageVersion As Integer

    Public Sub New(sageVersion As Integer)
        _sageVersion = sageVersion
    End Sub

    ''' <summary>
    ''' Columns are read by name through NullMappingDataReader. The DirectCast throws for any other
    ''' reader type, so the query must run through one.
    ''' </summary>
    Public Function MapRow(reader As IDataReader, rowNum As Integer) As PODetailDTO Implements IRowMapper(Of PODetailDTO).MapRow
        Dim row As NullMappingDataReader = DirectCast(reader, NullMappingDataReader)
        Dim line As New PODetailDTO
        With line
            ' "C" gives Part and "P" gives Product. Any other value, blank included, falls to
            ' Service.
            Select Case row.GetString("line_type")
                Case "C"
                    .OrderLineType = PODetailDTO.eOrderLineType.Part
                Case "P"
                    .OrderLineType = PODetailDTO.eOrderLineType.Product
                Case Else
                    .OrderLineType = PODetailDTO.eOrderLineType.Service
            End Select
            ' The line number is stored as text and converted with CInt. A padded value such as "
            ' 1" becomes 1, while text that isn't a number throws.
            .OrderLineNo = CInt(row.GetString("order_line_no"))
            .Warehouse = row.GetString("warehouse")
            .Product = row.GetString("product")
            .Description = row.GetString("description")
            .LongDescription = row.GetString("long_description")
            .Status = row.GetString("status")
            .BundleLineRef = row.GetString("bundle_line_ref")
            ' Dates are read as nullable, so a missing completion or required date stays Nothing
            ' rather than becoming a default date.
            .DateCompleted = row.GetNullableOfDate("date_completed")
            .RequiredDate = row.GetNullableOfDate("date_required")
            .DeliveryNo1 = row.GetString("delivery_no1")
            .DeliveryNo2 = row.GetString("delivery_no2")
            .DeliveryNo3 = row.GetString("delivery_no3")
            .PercentageDiscount = row.GetDouble("discount")
            .ProductDiscountCategory = row.GetString("discount_code")
            ' Only an exact "Y" sets the flag; "y", "N" or blank all leave it False.
            .valueDiscountFlag = row.GetString("value_disc_flag") = "Y"
            .GoodsVATIndicator = row.GetString("goods_vat_ind")
            .GRNRequired = row.GetString("grn_required")
            .InvoiceQtyToDate = row.GetDouble("inv_qty_to_date")
            .LogInvByQty = row.GetString("log_inv_by_qty")
            .VATCode = row.GetString("new_vat_code")
            .NLCategory = row.GetString("nl_category")
            .SerialInd = row.GetString("serial_indic")
            .Analysis1 = row.GetString("tran_code1")
            .Analysis2 = row.GetString("tran_code2")
            .Analysis3 = row.GetString("tran_code3")
            .UnitCode = row.GetString("unit_code")
            .Weight = row.GetDouble("weight")
            .Price = row.GetDouble("cost_price_u")
            ' Each quantity is kept twice: in stock units and in transaction units, from paired
            ' columns (qty_ordered and tran_order_qty, and so on).
            .QtyOrdered.Stock = row.GetDouble("qty_ordered")
            .QtyOrdered.Transaction = row.GetDouble("tran_order_qty")
            .QtyOriginalOrdered.Stock = row.GetDouble("orig_qty")
            .QtyOriginalOrdered.Transaction = row.GetDouble("tran_orig_orderq")
            .QtyReceived.Stock = row.GetDouble("qty_received")
            .QtyReceived.Transaction = row.GetDouble("tran_recd_qty")
            .QtyInvoiced.Stock = row.GetDouble("qty_invoiced")
            .QtyInvoiced.Transaction = row.GetDouble("tran_inv_qty")
            ' Actual cost is held in supplier currency per stock unit, and in base currency per
            ' stock and per transaction unit.
            .ActualPrice.SupplierCurrencyCosts.Stock = row.GetDouble("foreign_exp_cost")
            .ActualPrice.BaseCosts.Stock = row.GetDouble("local_expect_cost")
            .ActualPrice.BaseCosts.Transaction = row.GetDouble("tran_exp_cost")
            ' List cost is in supplier currency for each of the three units: pricing, stock and
            ' transaction.
            .ListPrice.SupplierCurrencyCosts.Pricing = row.GetDouble("list_cost_price_u")
            .ListPrice.SupplierCurrencyCosts.Stock = row.GetDouble("list_cost_stock_u")
            .ListPrice.SupplierCurrencyCosts.Transaction = row.GetDouble("list_cost_tran_u")
            ' The conversion between transaction and stock units is a factor plus the operand that
            ' says how the factor is applied.
            .TransStockConv.ConversionFactor = row.GetDouble("unit_factor")
            .TransStockConv.ConversionMethod = row.GetString("unit_operand")
            ' Val takes the leading number of the text and returns 0 for blank or non-numeric
            ' text, so these never throw. For example, "2" gives 2 and "" gives 0.
            .TransStockConv.FromDecimalPlaces = CInt(Val(row.GetString("trans_unit_dp")))
            .TransStockConv.ToDecimalPlaces = CInt(Val(row.GetString("stock_unit_dp")))
            ' The rowstamp column is read only from version 6 on. GetOrdinal throws for a column
            ' the row lacks, so for version 5 and below RowStamp is left unset.
            If _sageVersion >= 6 Then .RowStamp = DirectCast(row.GetValue(row.GetOrdinal("rowstamp")), Byte())
        End With
        Return line
    End Function
End Class

Namespace POBrowseRowMapper
''' <summary>
''' Maps a row of the order header browse (order_no, supplier, status).
''' </summary>
Public Class POOrderHeaderBrowseRowMapper
    Implements IRowMapper(Of POOrderBrowseDTO)

    ''' <summary>
    ''' Values come back as read, with no trimming, unlike the detail browse mapper in
    ''' POOrderDetailBrowseDAO.
    ''' </summary>
    Public Function MapRow(reader As IDataReader, rowNum As Integer) As POOrderBrowseDTO Implements IRowMapper(Of POOrderBrowseDTO).MapRow
        Dim row As NullMappingDataReader = DirectCast(reader, NullMappingDataReader)
        Return New POOrderBrowseDTO With {
            .PONumber = row.GetString("order_no"),
            .Supplier = row.GetString("supplier"),
            .Status = row.GetString("status")}
    End Function
End Class
End Namespace
