' Reads and adjusts purchase-ledger stock records in the stockm table for one warehouse and
' product pair. GetData builds a literal SELECT, runs it through the base DAO and passes the first
' row to BuildDTO, which copies each column into a POOStockDTO. Update does not write the DTO back
' field by field. It only adds AdjustOnOrderQty to the stored on_order_qty through a parameterised
' statement, so callers set that delta after reading or building the DTO.
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Common.Types
Imports Spring.Data.Common
Imports Prilelia.API.Framework.Data
Imports Spring.Data.Core
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Common.Data


Namespace Data

Public Class POOStockDAO
    Inherits SageBaseDAO
    Implements IPOOStockDAO


    ''' <summary>
    ''' Protected, so the DAO cannot be created with New from outside its own type hierarchy; it
    ''' ties the base DAO to the purchase ledger module.
    ''' </summary>
    Protected Sub New()
        MyBase.New(SageModules.PurchaseLedger)
    End Sub


    Public Function GetData(ByVal warehouse As String, product As String) As POOStockDTO Implements IPOOStockDAO.GetData

        ' Starts as an empty DTO, so a missing stock record returns a blank object rather than
        ' Nothing.
        Dim poostock As New POOStockDTO

        ' Both keys have trailing spaces trimmed and each single quote doubled before going into
        ' the literal, so a product AB'1 is written as 'AB''1'; a Nothing warehouse or product
        ' throws on TrimEnd before any query runs.
        Dim strSQL = "select warehouse, product, alpha, current_cost, purchase_key, " &
                " batch_traceability, serial_numbers, standard_cost, weight, expected_cost, " & _
                " on_order_qty , standard_labour, standard_material, standard_overhead, standard_subcontra , " & _
                " current_labour, current_material, current_overhead, current_subcontrac, " & _
                " unit_code , description, long_description, supplier, pricing_discount, qty_decimal_places , serial_numbers, " & _
                " stock_vat_type, purchase_unit, drawing_number , " & _
                " analysis_a, analysis_b, analysis_c, buyer_id " & _
                " from " & FullTableName("stockm") & _
                " where warehouse = '" & warehouse.TrimEnd.Replace("'", "''") & "' and product = '" & product.TrimEnd.Replace("'", "''") & "'"

        Dim ds As DataSet = MyBase.GetData(strSQL)
        ' Only the first row is mapped, and any further rows are ignored.
        If ds.Tables(0).Rows.Count > 0 Then
            poostock = BuildDTO(ds.Tables(0).Rows(0))
        End If

        Return poostock

    End Function

    ''' <summary>
    ''' Text columns go through ToString, so a DBNull becomes an empty string, but Field(Of Double)
    ''' throws InvalidCastException on a DBNull numeric column, so every cost and weight column must
    ''' hold a value.
    ''' </summary>
    Private Function BuildDTO(row As DataRow) As POOStockDTO
        Dim dto As New POOStockDTO
        With dto
            .Warehouse = row.Item("warehouse").ToString().TrimEnd
            .Product = row.Item("product").ToString().TrimEnd
            .Alpha = row.Item("alpha").ToString().TrimEnd
            .CurrentCost = row.Field(Of Double)("current_cost")
            .PurchaseKey = row.Item("purchase_key").ToString().TrimEnd
            .BatchTraceability = row.Item("batch_traceability").ToString().TrimEnd
            .SerialNumbers = row.Item("serial_numbers").ToString().TrimEnd
            .StandardCost = row.Field(Of Double)("standard_cost")
            .Weight = row.Field(Of Double)("weight")
            .ExpectedCost = row.Field(Of Double)("expected_cost")
            ' The current on_order_qty is not copied into AdjustOnOrderQty, which Update adds as a delta.
            ' Passing a DTO from GetData straight to Update leaves 5 as 5.
            .AdjustOnOrderQty = 0
            .StandardLabour = row.Field(Of Double)("standard_labour")
            .StandardMaterial = row.Field(Of Double)("standard_material")
            .StandardOverhead = row.Field(Of Double)("standard_overhead")
            .StandardSsubcontra = row.Field(Of Double)("standard_subcontra")
            .CurrentLabour = row.Field(Of Double)("current_labour")
            .CurrentMaterial = row.Field(Of Double)("current_material")
            .CurrentOverhead = row.Field(Of Double)("current_overhead")
            .CurrentSubcontra = row.Field(Of Double)("current_subcontrac")
            .Unit = row.Item("unit_code").ToString().TrimEnd
            .Description = row.Item("description").ToString().TrimEnd
            .LongDescription = row.Item("long_description").ToString().TrimEnd
            .Supplier = row.Item("supplier").ToString().TrimEnd
            .PricingDiscount = row.Item("pricing_discount").ToString().TrimEnd
            .QtyDecimalPlaces = row.Item("qty_decimal_places").ToString().TrimEnd
            .StockVatType = row.Item("stock_vat_type").ToString().TrimEnd
            .PurchaseUnit = row.Item("purchase_unit").ToString().TrimEnd
            .DrawingNumber = row.Item("drawing_number").ToString().TrimEnd
            .AnalysisA = row.Item("analysis_a").ToString().TrimEnd
            .AnalysisB = row.Item("analysis_b").ToString().TrimEnd
            .AnalysisC = row.Item("analysis_c").ToString().TrimEnd
            .BuyerID = row.Item("buyer_id").ToString().TrimEnd
        End With

        Return dto
    End Function


    ''' <summary>
    ''' Applies a relative change: with on_order_qty stored as 5, an AdjustOnOrderQty of 3 makes it
    ''' 8 and -2 makes it 3. Any exception is swallowed and reported as False, while a key that
    ''' matches no row still returns True because the affected-row count is not checked.
    ''' </summary>
    Public Function Update(ByVal poostock As POOStockDTO) As Boolean Implements IPOOStockDAO.Update
        Try
            Dim strSQL As String = ""

            Dim dbParamsBuilder = CreateDbParametersBuilder()

            ' The placeholders are positional ?, so the parameters must be created in statement
            ' order: the delta first, then warehouse, then product.
            With dbParamsBuilder
                .Create.Name("on_order_qty").Type(DbType.Double).Value(poostock.AdjustOnOrderQty)
                .Create.Name("warehouse").Type(DbType.String).Value(poostock.Warehouse)
                .Create.Name("product").Type(DbType.String).Value(poostock.Product)
            End With

            strSQL = " update " & FullTableName("stockm") & " set on_order_qty = on_order_qty + ? where warehouse = ? and product = ?"

            MyBase.AdoTemplate.ExecuteNonQuery(CommandType.Text, strSQL, dbParamsBuilder.GetParameters())

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class

End Namespace
