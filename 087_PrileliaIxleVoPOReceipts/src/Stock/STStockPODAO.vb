' Reads and updates stock master (stockm) rows for purchase order processing. GetData builds a
' parameterised select for one warehouse/product pair and hands the single row to BuildDTO, which
' maps each column onto an STStockPODTO. When either of two ProjectConfig flags is set, extra
' columns and an outer join to stockxpgm are added. BuildDTO tests the same pair of flags, so it
' only reads those columns when the query selected them. UpdateForOrder and UpdateForReceipt apply
' adjustments inside the UPDATE statement itself rather than writing back values read earlier.
Imports System.Data.SqlClient
Imports Prilelia.API.Framework
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types

Namespace Stock

    ''' <summary>
    ''' Data access for stockm, bound to the Order_Processing module through the base constructor,
    ''' which also supplies FullTableName, IsOracle, the parameter helpers and AdoTemplate.
    ''' </summary>
    Public Class STStockPODAO
        Inherits SageBaseDAO
        Implements ISTStockPODAO

        Public Sub New()
            MyBase.New(Types.SageModules.Order_Processing)
        End Sub

        ''' <summary>
        ''' True when either DA0533 or DA0512 is set. It gates both the extra select columns and the
        ''' stockxpgm join, so the two always appear together.
        ''' </summary>
        Private Function GetXPG() As Boolean

            Return ProjectConfig.DA0533 Or ProjectConfig.DA0512

        End Function


        ''' <summary>
        ''' Get the stock item data.
        ''' </summary>
        ''' <param name="warehouse">Warehouse code.</param>
        ''' <param name="product">Product code.</param>
        ''' <returns>STStockPODTO</returns>
        Public Function GetData(ByVal warehouse As String, ByVal product As String) As STStockPODTO Implements ISTStockPODAO.GetData

            Try

                ' Set only when the Oracle join has already opened a WHERE clause, so the key
                ' filter is appended with AND instead of a second WHERE.
                Dim joinSet As Boolean = False

                Dim sql As String = "select t1.warehouse, t1.product, alpha, current_cost, purchase_key, " &
                                    " batch_traceability, serial_numbers, standard_cost, weight, expected_cost, on_order_qty " &
                                    ", standard_labour, standard_material, standard_overhead, standard_subcontra " &
                                    ", current_labour, current_material, current_overhead, current_subcontrac, unit_code " &
                                    ", description, long_description, supplier, pricing_discount, qty_decimal_places " &
                                    ", serial_numbers, stock_vat_type, purchase_unit, drawing_number " &
                                    ", analysis_a, analysis_b, analysis_c, buyer_id, bin_number,analysis_x_ref "

                ' These columns are added under the same check as the join below, so they are
                ' never selected without it.
                If GetXPG() Then
                    sql &= ",delivery_qty_tol, analysis_d, analysis_e, analysis_f"
                End If

                sql &= " from " & FullTableName("stockm") & " t1"

                ' read without locks
                If Not IsOracle Then sql &= " with (NOLOCK)"

                If GetXPG() Then
                    ' Oracle uses the (+) outer-join form inside WHERE, and SQL Server uses LEFT
                    ' JOIN. In both cases a stockm row with no stockxpgm match is still returned,
                    ' with the joined columns null.
                    If IsOracle Then
                        sql &= String.Format(", {0} t2 where t1.warehouse = t2.warehouse(+) and t1.product = t2.product(+)", FullTableName("stockxpgm"))
                        joinSet = True
                    Else
                        sql &= String.Format(" left join {0} t2 on t1.warehouse = t2.warehouse and t1.product = t2.product",
                                             FullTableName("stockxpgm"))
                    End If
                End If


                ' With the Oracle join this gives "...t2.product(+) and t1.warehouse = @warehouse
                ' and t1.product = @product". In every other case it gives "... where t1.warehouse
                ' = @warehouse and t1.product = @product".
                sql &= If(joinSet, " and ", " where ") & " t1.warehouse = @warehouse and t1.product = @product"

                ' Values are bound to the @warehouse and @product placeholders rather than
                ' concatenated into the SQL text.
                Dim parameters() As IDataParameter = {CreateStringParameter("warehouse", warehouse),
                                                      CreateStringParameter("product", product)}

                Dim ds As DataSet = MyBase.GetData(sql, parameters)

                ' An unknown warehouse/product pair returns Nothing, so callers must test for it
                ' before using the DTO.
                If ds.Tables(0).Rows.Count = 0 Then

                    Return Nothing

                End If

                ' Only 1 row or 1 table expected
                Return BuildDTO(ds.Tables(0).Rows(0))


            Catch exception As Exception

                ' Throw without an argument rethrows the same exception with its original stack
                ' trace.
                Throw

            End Try

        End Function


        ''' <summary>
        ''' Build the DTO.
        ''' </summary>
        ''' <param name="row">Datarow.</param>
        ''' <returns>STStockPODTO</returns>
        Private Function BuildDTO(row As DataRow) As STStockPODTO

            ' Numeric columns are read with Field(Of Double), and a DBNull in any of them makes
            ' the call throw. Most text columns go through StrBlkIfNull instead.
            Dim retVal As New STStockPODTO
            Dim num As String

            With retVal

                ' current costs 
                .ItemCosts.Current.Total = row.Field(Of Double)("current_cost")
                ' The four current cost components are stored alongside the current total and are
                ' not summed here.
                .ItemCosts.Current.Labour = row.Field(Of Double)("current_labour")
                .ItemCosts.Current.Material = row.Field(Of Double)("current_material")
                .ItemCosts.Current.Overhead = row.Field(Of Double)("current_overhead")
                .ItemCosts.Current.SubContract = row.Field(Of Double)("current_subcontrac")

                ' Alpha, PurchaseKey and BatchTraceability are passed through StrBlkIfNull.
                .Alpha = APIUtils.StrBlkIfNull(row("alpha"))
                .PurchaseKey = APIUtils.StrBlkIfNull(row("purchase_key"))
                .BatchTraceability = APIUtils.StrBlkIfNull(row("batch_traceability"))

                ' =========================
                ' standard costs
                .ItemCosts.Standard.Total = row.Field(Of Double)("standard_cost")

                ' Exposing more distribution item fields
                .ItemCosts.Standard.Labour = row.Field(Of Double)("standard_labour")
                ' Standard cost components are mapped the same way as the current ones, each read
                ' independently of standard_cost.
                .ItemCosts.Standard.Material = row.Field(Of Double)("standard_material")
                .ItemCosts.Standard.Overhead = row.Field(Of Double)("standard_overhead")
                .ItemCosts.Standard.SubContract = row.Field(Of Double)("standard_subcontra")
                '=============
                .Weight = row.Field(Of Double)("weight")


                ' =========================
                .Description = APIUtils.StrBlkIfNull(row("description"))
                .LongDescription = APIUtils.StrBlkIfNull(row("long_description"))

                .OnOrderQty = row.Field(Of Double)("on_order_qty")

                .UnitCode = APIUtils.StrBlkIfNull(row("unit_code"))

                ' =========================
                .PricingDiscount = row.Field(Of String)("pricing_discount")
                .Supplier = APIUtils.StrBlkIfNull(row("supplier"))

                ' Field(Of String) returns Nothing for a null column. Null, empty and whitespace
                ' values all set QtyDecimalPlaces to 0; any other text is assigned unchanged.
                num = row.Field(Of String)("qty_decimal_places")
                If (Not String.IsNullOrWhiteSpace(num)) Then
                    .QtyDecimalPlaces = num
                Else
                    .QtyDecimalPlaces = 0
                End If

                ' serial_numbers appears twice in the select list, and this reads it by name.
                .SerialNumbers = APIUtils.StrBlkIfNull(row("serial_numbers"))
                .VatType = APIUtils.StrBlkIfNull(row("stock_vat_type"))
                ' =========================
                .ItemCosts.Expected.Total = row.Field(Of Double)("expected_cost")

                .PurchaseUnit = APIUtils.StrBlkIfNull(row("purchase_unit"))
                .DrawingNumber = APIUtils.StrBlkIfNull(row("drawing_number"))

                ' =====================================================
                ' Analysis 
                .AnalysisA = APIUtils.StrBlkIfNull(row("analysis_a"))
                .AnalysisB = APIUtils.StrBlkIfNull(row("analysis_b"))
                .AnalysisC = APIUtils.StrBlkIfNull(row("analysis_c"))
                .BuyerID = APIUtils.StrBlkIfNull(row("buyer_id"))

                .BinNumber = APIUtils.StrBlkIfNull(row("bin_number"))

                ' The analysis_x_ref column is exposed as NLCategory.
                .NLCategory = APIUtils.StrBlkIfNull(row("analysis_x_ref"))
                ' Warehouse and product are read back from the t1 columns and match the values the
                ' query filtered on.
                .Warehouse = APIUtils.StrBlkIfNull(row("warehouse"))   ' Not really needed.
                .ItemCode = APIUtils.StrBlkIfNull(row("product"))   ' Not really needed.

                ' Repeats the GetXPG test so these columns are only read when GetData selected
                ' them.
                If (ProjectConfig.DA0533 Or ProjectConfig.DA0512) Then

                    ' When analysis_d is DBNull, none of the four properties are set, even if
                    ' delivery_qty_tol holds a value.
                    If Not IsDBNull(row("analysis_d")) Then
                        .DeliveryQtyTolerance = APIUtils.StrBlkIfNull(row("delivery_qty_tol"))
                        .AnalysisD = APIUtils.StrBlkIfNull(row("analysis_d"))
                        .AnalysisE = APIUtils.StrBlkIfNull(row("analysis_e"))
                        .AnalysisF = APIUtils.StrBlkIfNull(row("analysis_f"))
                    End If

                End If


            End With

            Return retVal

        End Function

        ''' <summary>
        ''' Update for the order
        ''' </summary>
        ''' <param name="adjustOnOrderQtyBy">value to update the on order qty</param>
        ''' <param name="warehouse">Warehouse code</param>
        ''' <param name="product">Product code</param>
        ''' <remarks>Note this should really be in a stock module</remarks>
        Public Sub UpdateForOrder(ByVal adjustOnOrderQtyBy As Double, ByVal warehouse As String, ByVal product As String) Implements ISTStockPODAO.UpdateForOrder

            ' The adjustment is added in SQL, so a negative value reduces the quantity; for
            ' example, on_order_qty 10 with -4 becomes 6. If no row matches, nothing changes and
            ' no error is raised here.
            Dim sql As String = " update " & FullTableName("stockm") &
                                " set on_order_qty = on_order_qty + @adjustonorder" &
                                " where warehouse = @warehouse" &
                                " and product = @product"

            ' Each parameter name matches an @ placeholder in the statement.
            Dim dbParams As Spring.Data.Common.IDbParametersBuilder = CreateDbParametersBuilder()

            dbParams.Create().Name("warehouse").Type(DbType.String).Value(warehouse)
            dbParams.Create().Name("product").Type(DbType.String).Value(product)
            dbParams.Create().Name("adjustonorder").Type(DbType.Double).Value(adjustOnOrderQtyBy)

            AdoTemplate.ExecuteNonQuery(CommandType.Text, sql, dbParams.GetParameters)

        End Sub

        ''' <summary>
        ''' Update the stockm information when receipting
        ''' </summary>
        ''' <param name="receiptStockAdjust">DTO containing information to update the stock item (stockm)</param>
        ''' <remarks>Note the values are passed in a DTO to reduce the number of parameters</remarks>
        Public Sub UpdateForReceipt(ByVal receiptStockAdjust As ReceiptStockAdjustDTO) Implements ISTStockPODAO.UpdateForReceipt

            ' Quantity columns are incremented, while last_supplier, current_cost and
            ' current_material are overwritten. Labour, overhead and subcontract are reset to
            ' zero, so after a receipt the current breakdown holds material only. For example,
            ' physical_qty 50 with AdjustPhysicalQty 20 becomes 70, and on_order_qty 20 with
            ' AdjustOnOrderQty -20 becomes 0.
            Dim sql As String = " update " & FullTableName("stockm") &
                                " set on_order_qty = on_order_qty + @adjustonorder " &
                                ", physical_qty = physical_qty + @adjustphysicalqty " &
                                ", last_supplier = @lastsupplier  " &
                                ", month_to_date03 = month_to_date03 + @adjustmtd " &
                                ", year_to_date03 = year_to_date03 + @adjustytd  " &
                                ", current_cost = @current_cost  " &
                                ", current_material = @current_material  " &
                                ", current_labour=0.00 " &
                                ", current_overhead=0.00 " &
                                ", current_subcontrac=0.00 " &
                                ", uninspected_qty=uninspected_qty + @adjustuninspectedqty" &
                                " where warehouse = @warehouse" &
                                " and product = @product"

            ' The DTO carries all eight values; each maps to one placeholder.
            Dim dbParams As Spring.Data.Common.IDbParametersBuilder = CreateDbParametersBuilder()

            dbParams.Create().Name("warehouse").Type(DbType.String).Value(receiptStockAdjust.Warehouse)
            dbParams.Create().Name("product").Type(DbType.String).Value(receiptStockAdjust.Product)
            dbParams.Create().Name("adjustonorder").Type(DbType.Double).Value(receiptStockAdjust.AdjustOnOrderQty)
            dbParams.Create().Name("adjustphysicalqty").Type(DbType.Double).Value(receiptStockAdjust.AdjustPhysicalQty)
            dbParams.Create().Name("lastsupplier").Type(DbType.String).Value(receiptStockAdjust.LastSupplier)
            ' Month-to-date and year-to-date receipt totals are written to the slot-03 columns.
            dbParams.Create().Name("adjustmtd").Type(DbType.Double).Value(receiptStockAdjust.AdjustMonthToDateReceiptQty)
            dbParams.Create().Name("adjustytd").Type(DbType.Double).Value(receiptStockAdjust.AdjustYearToDateReceiptQty)
            dbParams.Create().Name("current_cost").Type(DbType.Double).Value(receiptStockAdjust.CurrentCost)
            dbParams.Create().Name("current_material").Type(DbType.Double).Value(receiptStockAdjust.MaterialCost)
            dbParams.Create().Name("adjustuninspectedqty").Type(DbType.Double).Value(receiptStockAdjust.AdjustUninspectedQty)

            ' Runs as a single statement. The affected row count is not checked, so a receipt for
            ' a missing stockm row passes silently.
            AdoTemplate.ExecuteNonQuery(CommandType.Text, sql, dbParams.GetParameters)

        End Sub

    End Class

End Namespace
