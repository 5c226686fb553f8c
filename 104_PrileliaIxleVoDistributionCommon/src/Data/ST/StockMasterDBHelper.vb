' Maps a StockDTO onto the stock master table stockm and its companion tables stockem, stockxpgm
' and stprexm, supplying the table-specific parts to the MasterDBHelper base.
' CreateDTOToDBBindings builds one bindings group per table, and marks stprexm or stockxpgm as
' Ignored when configuration or the DA flags switch them off. CreateNewFieldsList appends fixed
' values for extra columns, and the nested iterator keeps SttechDTO and StockBinDTO objects out of
' processing. Below version 6, stockem and stprexm are keyed by a combined whproduct column.
' AddParamsForBinding writes that key for new rows and UpdateWhereCondition matches it for
' existing ones, so their two version tests must stay alike.
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.API.Framework.MetaData

Namespace Data.ST

    Public Class StockMasterDBHelper
        Inherits MasterDBHelper(Of StockDTO)


        ''' <summary>
        ''' Each table property returns FullTableName of the short name. The same strings key the
        ''' binding groups, the update results and the table comparisons below, so a group and its
        ''' lookups must use the same property.
        ''' </summary>
        Protected ReadOnly Property MasterTableName() As String
           Get
               Return FullTableName("stockm")
           End Get
        End Property

        Protected ReadOnly Property StockEM() As String
            Get
                Return FullTableName("stockem")
            End Get
        End Property

        Protected ReadOnly Property StockxPGM() As String
            Get
                Return FullTableName("stockxpgm")
            End Get
        End Property

        Protected ReadOnly Property STtechM() As String
            Get
                Return FullTableName("sttechm")
            End Get
        End Property

        ''' <summary>
        ''' stprexm is the table that STPRExDAO also reads and writes, with the same whproduct
        ''' layout before version 6.
        ''' </summary>
        Protected ReadOnly Property STprexm() As String
            Get
                Return FullTableName("stprexm")
            End Get
        End Property

      
        ''' <summary>
        ''' Takes the base's per-table lists and appends values to the stockm, stockem and stockxpgm
        ''' entries, each fetched by table name through Item. The values are zero as Int64 for
        ''' last_where_used_ru, and empty strings for ssdstate and consumer_unit.
        ''' </summary>
        Public Overrides Function CreateNewFieldsList(ByVal stock As StockDTO) As MasterTablesUpdateResults

            Dim updateParamsAndValuesByTable As MasterTablesUpdateResults = MyBase.CreateNewFieldsList(stock)

            updateParamsAndValuesByTable.Item(MasterTableName).UpdateParams.Add(New DBParamAndValueDTO("last_where_used_ru") With {.Value = 0, .DBType = DbType.Int64})

            updateParamsAndValuesByTable.Item(StockEM).UpdateParams.Add(New DBParamAndValueDTO("ssdstate") With {.Value = String.Empty, .DBType = DbType.String})
            ' The spare column gets its empty value only below version 6; from 6 on, no spare
            ' parameter is added to stockem.
            If SageConfig.Sage500Version < 6 Then
                updateParamsAndValuesByTable.Item(StockEM).UpdateParams.Add(New DBParamAndValueDTO("spare") With {.Value = String.Empty, .DBType = DbType.String})
            End If

            ' consumer_unit is also bound to Stockxpg.ConsumerUnit in CreateStockPGDTOToDBBinding.
            updateParamsAndValuesByTable.Item(StockxPGM).UpdateParams.Add(New DBParamAndValueDTO("consumer_unit") With {.Value = String.Empty, .DBType = DbType.String})

            Return updateParamsAndValuesByTable

        End Function

        ''' <summary>
        ''' Only new rows are rewritten. For stockem and stprexm below version 6, the warehouse
        ''' binding is swapped for a whproduct binding and the product binding is dropped, so the
        ''' insert carries one key column. Every other binding, and every binding of an existing
        ''' row, goes straight to the base.
        ''' </summary>
        Protected Overrides Sub AddParamsForBinding(stock As StockDTO, binding As DTOBindingField, newValue As Object, propAttrInf As PropsAndAttributesDTO, isNew As Boolean)

            If isNew Then

                With binding

                    ' Stockem or stprexm before version 6. Keep this test the same as the one in
                    ' UpdateWhereCondition.
                    If (.DBTable = StockEM Or .DBTable = STprexm) AndAlso SageConfig.Sage500Version < 6 Then

                        ' newValue is not used for the key: whproduct comes from the stock's own
                        ' Warehouse and Product. For example, "A" and "P100" give "A P100", with
                        ' no trimming.
                        If .DBFieldName = "warehouse" Then

                            Dim whproduct As String = stock.Warehouse.PadRight(2) & stock.Product

                            ' The substitute binding sets only DBTable and DBFieldName; no other
                            ' setting of the original binding is copied to it.
                            MyBase.AddParamsForBinding(stock, New DTOBindingField With {.DBTable = binding.DBTable, .DBFieldName = "whproduct"}, whproduct, propAttrInf, isNew)
                            Exit Sub

                        ElseIf .DBFieldName = "product" Then
                            ' Product is already part of whproduct, so returning here keeps the
                            ' base from adding a separate product parameter.
                            Exit Sub
                        End If

                    End If
                End With

            End If

            MyBase.AddParamsForBinding(stock, binding, newValue, propAttrInf, isNew)


        End Sub

        ''' <summary>
        ''' Only the property name is tested: StockEM.IsSaved is skipped for every table and column,
        ''' and all other fields fall through the empty Case Else to False.
        ''' </summary>
        Protected Overrides Function IgnoreField(tableName As String, propertyName As String, dbField As String) As Boolean

            Select Case propertyName
                Case "StockEM.IsSaved"
                    Return True
                Case Else
            End Select

            Return False

        End Function

        ''' <summary>
        ''' Builds one group per table, keyed by the table name, each from its own function. The
        ''' SpecialTableProperties entries then mark whole tables Ignored according to
        ''' configuration.
        ''' </summary>
        Protected Overrides Function CreateDTOToDBBindings() As DTOToDBBindings

            Dim dtoToDBBindings As New DTOToDBBindings
            dtoToDBBindings.AddForGroup(MasterTableName, CreateStockMDTOToDBBinding())
            dtoToDBBindings.AddForGroup(StockEM, CreateStockEMDTOToDBBinding())
            dtoToDBBindings.AddForGroup(StockxPGM, CreateStockPGDTOToDBBinding())

            dtoToDBBindings.AddForGroup(STprexm, CreateStockPRDTOToDBBinding())

            ' PR_INSTAL is read here and again in CreateStockPRDTOToDBBinding. When it is false,
            ' stprexm is marked Ignored as a table and its only binding is also Ignored.
            If Not SageConfig.GetBool("PR_INSTAL") Then
                dtoToDBBindings.SpecialTableProperties.Add(STprexm, DTOBindingMode.Ignored)
            End If
            ' Without the projects of its columns, no stockxpgm field is read, so its row is never
            ' found and a second save would insert it again: the table is left alone.
            If Not (DA0512 OrElse DA0533 OrElse DA0534) Then
                dtoToDBBindings.SpecialTableProperties.Add(StockxPGM, DTOBindingMode.Ignored)
            End If

            Return dtoToDBBindings

        End Function


        ''' <summary>
        ''' Binds stockm columns to top-level StockDTO properties. Most entries just pair a property
        ''' with its column; a DTOBindingMode is given only where a column depends on the version.
        ''' </summary>
        Private Function CreateStockMDTOToDBBinding() As DTOToDBBindings
            Dim masterBindings As New DTOToDBBindings
            With masterBindings
                ' Warehouse and Product are the only entries here that also list stockem,
                ' stockxpgm and stprexm as further tables.
                .Add("Warehouse", "warehouse", StockEM, StockxPGM, STprexm)
                .Add("Product", "product", StockEM, StockxPGM, STprexm)
                .Add("Alpha", "alpha")
                .Add("Description", "description")
                .Add("Supersession", "supersession")
                .Add("SupersessionDate", "supsession_date")
                .Add("Alternatives01", "alternatives01")
                .Add("Alternatives02", "alternatives02")
                .Add("Alternatives03", "alternatives03")
                .Add("Alternatives04", "alternatives04")
                .Add("Alternatives05", "alternatives05")
                .Add("Alternatives06", "alternatives06")
                .Add("Alternatives07", "alternatives07")
                .Add("Alternatives08", "alternatives08")
                .Add("Alternatives09", "alternatives09")
                .Add("Alternatives10", "alternatives10")
                .Add("UnitCode", "unit_code")
                .Add("BinNumber", "bin_number")
                .Add("IssueDate", "issue_date")
                .Add("StockDate", "stock_date")
                .Add("DeliveryDate", "delivery_date")
                .Add("LongDescription", "long_description")
                .Add("OldVatCode", "old_vat_code")
                .Add("AbcCategory", "abc_category")
                .Add("Discount", "discount")
                .Add("NominalKey", "nominal_key")
                .Add("PurchaseKey", "purchase_key")
                .Add("SerialNumbers", "serial_numbers")
                .Add("AnalysisA", "analysis_a")
                .Add("AnalysisB", "analysis_b")
                .Add("AnalysisC", "analysis_c")
                .Add("QueueSequence", "queue_sequence")
                .Add("QuantityDecimalPlaces", "qty_decimal_places")
                .Add("ReorderBatchingMode", "mrp_batching")
                .Add("MRPSafetyLevel", "working_level")
                .Add("MakeOrBuy", "make_or_buy")
                .Add("StandardSellingUnits", "selling_unit")
                .Add("BulkItem", "bulk_item")
                .Add("DrawingNumber", "drawing_number")
                .Add("CatalogueNumber", "catalogue_number")
                .Add("UnitLength", "unit_length")
                .Add("UnitWidth", "unit_width")
                .Add("UnitHeight", "unit_height")
                .Add("Supplier", "supplier")
                .Add("BatchTraceability", "batch_traceability")
                .Add("LastSupplier", "last_supplier")
                .Add("StandardCostFreeze", "std_cost_freeze")
                .Add("ReorderFreeze", "reorder_freeze")
                .Add("PhysicalQuantity", "physical_qty")
                .Add("AllocatedQuantity", "allocated_qty")
                .Add("BackOrderQuantity", "back_order_qty")
                .Add("ForwardOrderQuantity", "forward_order_qty")
                .Add("OnOrderQuantity", "on_order_qty")
                .Add("Price", "price")
                .Add("Weight", "weight")
                .Add("WeightLow", "weight_low")
                .Add("StandardCost", "standard_cost")
                .Add("CurrentCost", "current_cost")
                .Add("ExpectedCost", "expected_cost")
                .Add("EconomicReorderQ", "economic_reorder_q")
                .Add("LeadTime", "lead_time")
                .Add("MinimumStockLevel", "min_stock_level")
                .Add("AverageSalesValue", "average_sales_valu")
                .Add("MonthToDate01", "month_to_date01")
                .Add("MonthToDate02", "month_to_date02")
                .Add("MonthToDate03", "month_to_date03")
                .Add("MonthToDate04", "month_to_date04")
                .Add("MonthToDate05", "month_to_date05")
                .Add("MonthToDate06", "month_to_date06")
                .Add("MonthToDate07", "month_to_date07")
                .Add("MonthToDate08", "month_to_date08")
                .Add("MonthToDate09", "month_to_date09")
                .Add("MonthToDate10", "month_to_date10")
                .Add("YearToDate01", "year_to_date01")
                .Add("YearToDate02", "year_to_date02")
                .Add("YearToDate03", "year_to_date03")
                .Add("YearToDate04", "year_to_date04")
                .Add("YearToDate05", "year_to_date05")
                .Add("YearToDate06", "year_to_date06")
                .Add("YearToDate07", "year_to_date07")
                .Add("YearToDate08", "year_to_date08")
                .Add("YearToDate09", "year_to_date09")
                .Add("YearToDate10", "year_to_date10")
                .Add("PreviousSaleValue1", "previous_sale_val1")
                .Add("PreviousSaleValue2", "previous_sale_val2")
                .Add("PreviousSaleValue3", "previous_sale_val3")
                .Add("PeriodIssueQuantity01", "period_issue_qty01")
                .Add("PeriodIssueQuantity02", "period_issue_qty02")
                .Add("PeriodIssueQuantity03", "period_issue_qty03")
                .Add("PeriodIssueQuantity04", "period_issue_qty04")
                .Add("PeriodIssueQuantity05", "period_issue_qty05")
                .Add("PeriodIssueQuantity06", "period_issue_qty06")
                .Add("PeriodIssueQuantity07", "period_issue_qty07")
                .Add("PeriodIssueQuantity08", "period_issue_qty08")
                .Add("PeriodIssueQuantity09", "period_issue_qty09")
                .Add("PeriodIssueQuantity10", "period_issue_qty10")
                .Add("PeriodIssueQuantity11", "period_issue_qty11")
                .Add("PeriodIssueQuantity12", "period_issue_qty12")
                .Add("PeriodIssueQuantity13", "period_issue_qty13")
                .Add("PeriodIssueValue01", "period_issue_val01")
                .Add("PeriodIssueValue02", "period_issue_val02")
                .Add("PeriodIssueValue03", "period_issue_val03")
                .Add("PeriodIssueValue04", "period_issue_val04")
                .Add("PeriodIssueValue05", "period_issue_val05")
                .Add("PeriodIssueValue06", "period_issue_val06")
                .Add("PeriodIssueValue07", "period_issue_val07")
                .Add("PeriodIssueValue08", "period_issue_val08")
                .Add("PeriodIssueValue09", "period_issue_val09")
                .Add("PeriodIssueValue10", "period_issue_val10")
                .Add("PeriodIssueValue11", "period_issue_val11")
                .Add("PeriodIssueValue12", "period_issue_val12")
                .Add("PeriodIssueValue13", "period_issue_val13")
                .Add("StandardLabour", "standard_labour")
                .Add("StandardOverhead", "standard_overhead")
                .Add("StandardMaterial", "standard_material")
                .Add("StandardSubcontra", "standard_subcontra")
                .Add("ReorderIncrementQuantity", "mrp_reorder_roundi")
                .Add("StandardBuyingFactor", "purchase_factor")
                .Add("StandardSellingFactor", "selling_factor")
                .Add("SafetyStockLevel", "safety_stock_level")
                .Add("MaterialOnCost", "material_on_cost")
                .Add("LabourOnCost", "labour_on_cost")
                .Add("OverheadOnCost", "overhead_on_cost")
                .Add("MaximumStockLevel", "maximum_stock_leve")
                .Add("StandardShelfLife", "shelf_life")
                .Add("StockLength", "stock_length")
                .Add("StockWidth", "stock_width")
                .Add("StockHeight", "stock_height")
                .Add("CurrentMaterial", "current_material")
                .Add("CurrentLabour", "current_labour")
                .Add("CurrentOverhead", "current_overhead")
                .Add("CurrentSubContract", "current_subcontrac")
                .Add("UninspectedQuantity", "uninspected_qty")
                .Add("PeriodDemand01", "period_demand01")
                .Add("PeriodDemand02", "period_demand02")
                .Add("PeriodDemand03", "period_demand03")
                .Add("PeriodDemand04", "period_demand04")
                .Add("PeriodDemand05", "period_demand05")
                .Add("PeriodDemand06", "period_demand06")
                .Add("PeriodDemand07", "period_demand07")
                .Add("PeriodDemand08", "period_demand08")
                .Add("PeriodDemand09", "period_demand09")
                .Add("PeriodDemand10", "period_demand10")
                .Add("PeriodDemand11", "period_demand11")
                .Add("PeriodDemand12", "period_demand12")
                .Add("PeriodDemand13", "period_demand13")
                .Add("SafetyDays", "safety_days")
                .Add("ReviewDays", "review_days")
                .Add("ReorderDays", "reorder_days")
                .Add("ExpectedPRYield", "pr_yield")
                .Add("AdminCost", "setup_cost")
                .Add("Spare01", "dspare01")
                .Add("Spare02", "dspare02")
                .Add("Spare03", "dspare03")
                .Add("Spare04", "dspare04")
                .Add("Spare05", "dspare05")
                .Add("Spare06", "dspare06")
                .Add("Spare07", "dspare07")
                .Add("Spare08", "dspare08")
                .Add("Spare09", "dspare09")
                .Add("Spare10", "dspare10")
                .Add("InspectionYield", "inspection_yield")
                .Add("HoldingCost", "holding_cost")
                .Add("InspectCycle", "inspect_cycle")
                .Add("BatchReceipts", "batch_receipts")
                .Add("LastRevalue", "last_revalue")
                .Add("SubOncost", "sub_oncost_")
                .Add("SpareInteger", "spare_integer")
                .Add("StockTakeToleran", "stock_take_toleran")
                .Add("InventoryType", "mps_type")
                .Add("Spare", "spare")
                .Add("WholesalePrice", "wholesale_price")
                .Add("WorderAllocations", "worder_allocations")
                .Add("Spare2", "spare2")
                .Add("AnalysisXRef", "analysis_x_ref")
                .Add("VatInclusive", "vat_inclusive")
                .Add("StockVatType", "stock_vat_type")
                .Add("BuyerId", "buyer_id")
                .Add("LevelOfDetail", "level_of_detail")
                .Add("PricingDiscount", "pricing_discount")
                .Add("DespatchUnitUse", "despatch_unit_use")
                .Add("DespatchUnits", "despatch_units")
                .Add("StandardBuyingUnit", "purchase_unit")
                .Add("StockType", "stock_type")
                .Add("Packaging", "packaging")

                .Add("ShippingCategory", "shipping_category")

                ' These three columns are Ignored up to and including version 6, a different
                ' cut-off from the below-6 test used for whproduct. At version 6 the split
                ' warehouse and product keys apply, yet these columns are still left out.
                .Add(New DTOBinding("ReplenishCategory", "replenish_category", If(SageConfig.Sage500Version <= 6, DTOBindingMode.Ignored, DTOBindingMode.ReadWrite)))
                .Add(New DTOBinding("Held", "held_flag", If(SageConfig.Sage500Version <= 6, DTOBindingMode.Ignored, DTOBindingMode.ReadWrite)))
                .Add(New DTOBinding("Obsolete", "obsolete_flag", If(SageConfig.Sage500Version <= 6, DTOBindingMode.Ignored, DTOBindingMode.ReadWrite)))

                .Add("LowestUsageDepth", "lowest_where_used")
                .Add("RowStamp", "rowstamp")
            End With
            ' Called here without a prefix, while the stockem and stockxpgm groups pass StockEM
            ' and Stockxpg, the prefixes of their property paths.
            ExcludeSaveStatusFields(masterBindings)
            Return masterBindings
        End Function

        ''' <summary>
        ''' stockem bindings read nested StockEM properties. Warehouse and product are KeyField
        ''' bindings, which AddParamsForBinding replaces with whproduct for new rows below version
        ''' 6.
        ''' </summary>
        Private Function CreateStockEMDTOToDBBinding() As DTOToDBBindings
            Dim stkem As New DTOToDBBindings
            With stkem
                .Add(New DTOBinding("StockEM.Warehouse", "warehouse", DTOBindingMode.KeyField))
                .Add(New DTOBinding("StockEM.Product", "product", DTOBindingMode.KeyField))
                .Add("StockEM.CommodityCode", "commodity")
                .Add("StockEM.CountryOrigin", "country_orig")
                .Add("StockEM.StatisticsIndicator", "statind")
                .Add("StockEM.ProcessIndicator", "procind")
                .Add("StockEM.SizeSupplementaryUnts", "suppunitqty")
                .Add("StockEM.WeightKg", "weightkg")
            End With
            ExcludeSaveStatusFields(stkem, "StockEM")
            Return stkem
        End Function

        Private Function CreateStockPGDTOToDBBinding() As DTOToDBBindings
            Dim stkpg As New DTOToDBBindings
            With stkpg
                ' The key columns have the same warehouse and product names as in stockm.
                ' UpdateWhereCondition matches them trimmed for this table at every version.
                .Add(New DTOBinding("Stockxpg.Warehouse", "warehouse", DTOBindingMode.KeyField))
                .Add(New DTOBinding("Stockxpg.Product", "product", DTOBindingMode.KeyField))
                ' Each optional column follows its own flag: DA0512 for the three analysis
                ' columns, DA0533 for delivery_qty_tol and DA0534 for call_off_qty_tol. A cleared
                ' flag makes the column Excluded, and with all three cleared CreateDTOToDBBindings
                ' ignores the whole table.
                .Add(New DTOBinding("Stockxpg.AnalysisD", "analysis_d", If(DA0512, DTOBindingMode.ReadWrite, DTOBindingMode.Excluded)))
                .Add(New DTOBinding("Stockxpg.AnalysisE", "analysis_e", If(DA0512, DTOBindingMode.ReadWrite, DTOBindingMode.Excluded)))
                .Add(New DTOBinding("Stockxpg.AnalysisF", "analysis_f", If(DA0512, DTOBindingMode.ReadWrite, DTOBindingMode.Excluded)))
                .Add(New DTOBinding("Stockxpg.DeliveryQtyTol", "delivery_qty_tol", If(DA0533, DTOBindingMode.ReadWrite, DTOBindingMode.Excluded)))
                .Add(New DTOBinding("Stockxpg.CallOffQtyTol", "call_off_qty_tol", If(DA0534, DTOBindingMode.ReadWrite, DTOBindingMode.Excluded)))
            End With
            ExcludeSaveStatusFields(stkpg, "Stockxpg")
            ' ConsumerUnit is added after the ExcludeSaveStatusFields call and, unlike the columns
            ' above, has no flag test.
            stkpg.Add("Stockxpg.ConsumerUnit", "consumer_unit")

            Return stkpg
        End Function

        ''' <summary>
        ''' stprexm has a single binding, ExpRevCode to expense, with no key fields in this group.
        ''' Its warehouse and product come from the stockm Warehouse and Product entries that list
        ''' STprexm.
        ''' </summary>
        Private Function CreateStockPRDTOToDBBinding() As DTOToDBBindings
            Dim expcost As New DTOToDBBindings
            With expcost
                .Add(New DTOBinding("ExpRevCode", "expense", If(SageConfig.GetBool("PR_INSTAL"), DTOBindingMode.ReadWrite, DTOBindingMode.Ignored)))
            End With
            Return expcost
        End Function

        ''' <summary>
        ''' Returns the nested StockDTOIterator, whose ProcessThisType decides which DTO objects are
        ''' processed.
        ''' </summary>
        Protected Overrides Function CreateDTOIterator() As DTOIterator

            Return New StockDTOIterator()

        End Function

        Private Class StockDTOIterator
            Inherits DTOIterator

            ''' <summary>
            ''' Compares exact runtime types with Is. SttechDTO and StockBinDTO objects return
            ''' False, while objects of any other type, including types derived from those two,
            ''' return True.
            ''' </summary>
            Protected Overrides Function ProcessThisType(dto As Object) As Boolean
                If dto.GetType Is GetType(SttechDTO) Then
                    Return False

                ElseIf dto.GetType Is GetType(Types.DTO.StockBinDTO) Then
                    Return False

                End If

                Return True

            End Function

        End Class
        ''' <summary>
        ''' Builds the where clause as literal SQL, doubling single quotes in the values. Below
        ''' version 6, stockem and stprexm match the untrimmed combined key: warehouse "A" and
        ''' product "O'K" give " where whproduct = 'A O''K' ". Every other case matches warehouse
        ''' and product separately, with trailing spaces trimmed.
        ''' </summary>
        Protected Overrides Function UpdateWhereCondition(tableName As String, masterTableDTO As StockDTO, paramsForChanges As MasterTablesUpdateResults) As String

            If (tableName = StockEM Or tableName = STprexm) AndAlso SageConfig.Sage500Version < 6 Then
                Dim whproduct As String = masterTableDTO.Warehouse.PadRight(2) & masterTableDTO.Product
                Return " where whproduct = '" & whproduct.Replace("'", "''") & "' "
            Else
                ' This branch covers stockm and stockxpgm at every version, and stockem and
                ' stprexm from version 6.
                Return " where warehouse = '" & masterTableDTO.Warehouse.TrimEnd.Replace("'", "''") & "' and product = '" & masterTableDTO.Product.TrimEnd.Replace("'", "''") & "'"
            End If
        End Function


    End Class

End Namespace
