' Validates a sales order standard (stock item) line and copies the DTO's values onto the Sage
' SOPStandardItemLine it wraps. ValidateLine first resolves the stock item and warehouse, because
' every later step depends on them. It then applies fulfilment, units, tax code, prices, discount,
' warehouse name, dates, documents and nominal specification, recording failures instead of
' stopping so every message is reported. Only a line with no failures is recalculated and
' confirmed. Data access objects and the default warehouse provider are resolved lazily from
' InstancesManager and can be replaced through their setters, and some Sage exceptions are
' registered as allowable warnings on the line before the assignments that can raise them.
Imports Prilelia.Sage200.Finance.Server.Stock
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Server.SOP.Customisation
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
Imports Prilelia.Sage200.Server
Imports Sage.Accounting.Common
Imports Sage.Accounting.SOP
Imports Sage.Accounting.Stock


Namespace Prilelia.Sage200.Finance.Server.Validation.SOP

    Public Class StandardLineTypeValidator
        Inherits FreeTextLineTypeValidator

        ''' <summary>
        ''' Lazily resolved collaborators. Each stays Nothing until its property is first read, and
        ''' a setter can inject a replacement before that.
        ''' </summary>
        Private _stockSDAO As IStockSDAO
        Private _warehouseSDAO As IWarehouseSDAO
        Private _defaultWarehouseProvider As IDefaultWarehouseProvider
        Private _sopStandardCustomisationDAO As SOPStandardCustomisationDAO

        Public Property StockSDAO() As IStockSDAO
            Get
                If _stockSDAO Is Nothing Then
                    ' The registration key is the interface's own type name, for example
                    ' "IStockSDAO".
                    _stockSDAO = InstancesManager.Resolve(Of IStockSDAO)(GetType(IStockSDAO).Name)
                End If
                Return _stockSDAO
            End Get
            Set(ByVal value As IStockSDAO)
                _stockSDAO = value
            End Set
        End Property

        Public Property WarehouseSDAO() As IWarehouseSDAO
            Get
                If _warehouseSDAO Is Nothing Then
                    _warehouseSDAO = InstancesManager.Resolve(Of IWarehouseSDAO)(GetType(IWarehouseSDAO).Name)
                End If
                Return _warehouseSDAO
            End Get
            Set(ByVal value As IWarehouseSDAO)
                _warehouseSDAO = value
            End Set
        End Property

        Public Property DefaultWarehouseProvider() As IDefaultWarehouseProvider
            Get
                If _defaultWarehouseProvider Is Nothing Then
                    _defaultWarehouseProvider = InstancesManager.Resolve(Of IDefaultWarehouseProvider)("DefaultWarehouseProvider")
                End If
                Return _defaultWarehouseProvider
            End Get
            Set(ByVal value As IDefaultWarehouseProvider)
                _defaultWarehouseProvider = value
            End Set
        End Property

        Public Overridable ReadOnly Property SOPStandardCustomisationDAO() As SOPStandardCustomisationDAO
            Get
                If _sopStandardCustomisationDAO Is Nothing Then
                    ' Created directly rather than resolved. Because the property is Overridable,
                    ' a subclass can supply a different instance.
                    _sopStandardCustomisationDAO = New SOPStandardCustomisationDAO
                End If
                Return _sopStandardCustomisationDAO
            End Get
        End Property

        Protected Overrides ReadOnly Property ValidatorFor() As Types.OrderProcessing.Detail.LineType
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Receives the line as OrderFreeTextDTO but casts it to SalesOrderItemDTO, so any other
        ''' DTO type raises InvalidCastException here.
        ''' </summary>
        Protected Overrides Function ValidateLine(ByVal objectToValidate As OrderFreeTextDTO) As Boolean
            Dim result As Boolean = True
            ' Cleared so that parameters left from a previously validated line are not attached to
            ' this line's messages.
            Me.MessageParameters = New List(Of String)
            Dim salesOrderItemDTO As SalesOrderItemDTO = CType(objectToValidate, SalesOrderItemDTO)
            Dim standardLine As SOPStandardItemLine = CType(objectToValidate.SageObject, SOPStandardItemLine)
            ' If the required data fails, validation ends at once, because the later steps read
            ' the stock item and warehouse that this step sets.
            If (Not PopulateRequiredData(standardLine, CType(objectToValidate, SalesOrderItemDTO))) Then
                Return False
            End If

            Dim sopOrder As SOPOrderReturn = CType(objectToValidate.OrderDTO.SageObject, SOPOrderReturn)
            ' From here every step runs even after an earlier one fails, so one pass reports every
            ' problem on the line. result only ever changes from True to False.
            If (Not PopulateFulfilment(standardLine, salesOrderItemDTO, sopOrder)) Then
                result = False
            End If

            If Not PopulateUnits(standardLine, salesOrderItemDTO, sopOrder) Then
                result = False
            End If

            If Not PopulateTaxCode(standardLine, objectToValidate) Then
                result = False
            End If

            If Not PopulatePrices(sopOrder, standardLine, objectToValidate) Then
                result = False
            End If

            If Not PopulateDiscount(sopOrder, standardLine, objectToValidate) Then
                result = False
            End If

            ' A warehouse given in the DTO overrides the name on the line's warehouse item.
            ' Quotations keep whatever warehouse the line already has.
            If ((Not String.IsNullOrWhiteSpace(salesOrderItemDTO.Warehouse)) AndAlso (Not TypeOf objectToValidate.OrderDTO Is QuotationDTO)) Then ' IN/102640 Do not update warehouse for quotations.
                standardLine.WarehouseItem.Warehouse.Name = salesOrderItemDTO.Warehouse
            End If

            PopulateDates(standardLine, salesOrderItemDTO)

            PopulatePickingListAndDespatchNote(standardLine, salesOrderItemDTO)

            If Not SetNominalSpecification(salesOrderItemDTO, standardLine) Then
                result = False
            End If

            ' Recalculation and Confirm run only for a fully valid line. Recalculation comes
            ' first, so Confirm acts on the line after its values have been recalculated.
            If result = True Then
                standardLine.RecalculateValues()
            End If

            If result = True Then
                standardLine.Confirm()
            End If

            Return (result)
        End Function

        ''' <summary>
        ''' Sets item, warehouse, quantity, allocation and description in that order. A False from
        ''' PopulateStockItemAndWarehouse returns before the quantity is touched.
        ''' </summary>
        Private Function PopulateRequiredData(ByVal standardLine As SOPStandardItemLine, ByVal objectToValidate As SalesOrderItemDTO) As Boolean
            Dim result As Boolean = True
            ' Populates item and warehouseitem. Also populates lineQuantity.
            If (Not PopulateStockItemAndWarehouse(standardLine, objectToValidate)) Then
                Return False
            End If

            ' When the ledger records cancelled order lines, Ex20284Exception is registered as an
            ' allowable warning for this line before the quantity is set.
            If standardLine.SOPOrderReturn.SOPLedger.Setting.RecordCancelledOrdLines Then
                Sage.Accounting.Application.AllowableWarnings.Add(standardLine, GetType(Sage.Accounting.Exceptions.Ex20284Exception))
            End If

            Try
                ' Setting the quantity can raise an insufficient-holding exception. IgnoreWarning,
                ' given the code and warehouse, decides whether the exception is accepted as a
                ' warning on the line or fails the line.
                standardLine.LineQuantity = CDec(objectToValidate.LineQuantity)
            Catch ex As Sage.Accounting.Exceptions.StockItemHoldingInsufficientException
                If Me.IgnoreWarning(objectToValidate, "InsufficientQuantity", objectToValidate.Code, objectToValidate.Warehouse) Then
                    Sage.Accounting.Application.AllowableWarnings.Add(standardLine, GetType(Sage.Accounting.Exceptions.StockItemHoldingInsufficientException))
                Else
                    result = False
                End If
            End Try

            ' Traceable auto-selection and allocation apply only to orders, not quotations.
            If Not TypeOf objectToValidate.OrderDTO Is QuotationDTO Then
                If (standardLine.TraceableAllocationAdjustment IsNot Nothing) Then
                    standardLine.TraceableAllocationAdjustment.AutoSelect()
                End If

                ' Allocation is copied only if the DTO gives one, the ledger allocates on order
                ' entry, and the item is neither non-stock nor service. When the default warehouse
                ' was applied earlier, AllocatedQuantity was set to 0, so 0 is allocated.
                If (objectToValidate.AllocatedQuantity.HasValue AndAlso standardLine.SOPLedger.Setting.AllocateStkOnOrderEntry AndAlso
                           (Not standardLine.StockItemType = StockItemTypeEnum.EnumStockItemTypeNonStock AndAlso
                           Not standardLine.StockItemType = StockItemTypeEnum.EnumStockItemTypeService)) Then
                    standardLine.ToAllocateQuantity = objectToValidate.AllocatedQuantity.Value
                End If
            End If

            PopulateItemDescription(standardLine, objectToValidate)

            Return result
        End Function

        ''' <summary>
        ''' Returns False with a message for an unknown code, a missing or unknown warehouse, or a
        ''' rejected quantity. The line's Item and WarehouseItem are assigned only after all of
        ''' those checks pass.
        ''' </summary>
        Private Function PopulateStockItemAndWarehouse(ByVal sopLine As SOPStandardItemLine, ByVal copyFrom As SalesOrderItemDTO) As Boolean
            Dim stockItem As Sage.Accounting.Stock.StockItem
            stockItem = GetStockItem(copyFrom)
            ' If StockSDAO cannot find the code, the customisation DAO gets a second chance before
            ' the code is reported as InvalidCode.
            If stockItem Is Nothing Then

                stockItem = SOPStandardCustomisationDAO.PopulateCustomisedData(copyFrom)

                If stockItem Is Nothing Then
                    Me.MessageParameters = (New String() {copyFrom.Code}).ToList
                    AddMessage("InvalidCode")
                    Return False
                End If
            End If
            Dim result As Boolean = True
            Dim warehouseItem As Sage.Accounting.Stock.WarehouseItem
            ' The default warehouse provider is used only when the order asks for it, the line
            ' names no warehouse, and the item is held at more than one location. A
            ' single-location item is handled further down without the provider.
            If (CType(copyFrom.OrderDTO, SalesOrderDTOBase).SalesOrderBaseDTO.UseDefaultWarehouse = True AndAlso String.IsNullOrWhiteSpace(copyFrom.Warehouse) AndAlso stockItem.Locations.Count > 1) Then
                Try
                    ' An exception from the provider and a blank result both end validation with a
                    ' Generic message. A line placed in the default warehouse has its allocation
                    ' set to 0.
                    copyFrom.Warehouse = DefaultWarehouseProvider.GetDefaultWarehouse
                    ' Use Default Warehouse
                    copyFrom.AllocatedQuantity = CDec(0)
                    If String.IsNullOrWhiteSpace(copyFrom.Warehouse) Then
                        Me.MessageParameters = (New String() {"Default warehouse system key is not configured"}).ToList
                        AddMessage("Generic")
                        Return False
                    End If
                Catch e As Exception
                    Me.MessageParameters = (New String() {"Whether the prilelia system key table doesn't exist or the default warehouse system key is not configured."}).ToList
                    AddMessage("Generic")
                    Return False
                End Try
            End If

            warehouseItem = Nothing

            ' If the warehouse is still blank, the fallback order is the order's SupplyFrom, then
            ' the item's only location. For example, an item held at two warehouses, with no line
            ' warehouse and no SupplyFrom, fails with WarehouseRequired.
            If String.IsNullOrWhiteSpace(copyFrom.Warehouse) Then
                If String.IsNullOrWhiteSpace(copyFrom.OrderDTO.SupplyFrom) = False Then
                    copyFrom.Warehouse = copyFrom.OrderDTO.SupplyFrom
                Else
                    ' Sage will only throw an invalid warehouse error if there are 2 locations.
                    If stockItem.Locations.Count = 1 Then
                        ' No warehouse supplied - use default.
                        warehouseItem = stockItem.Locations(0).WarehouseItem
                        ' This path sets warehouseItem directly, so the lookup by name below is
                        ' skipped.
                        copyFrom.Warehouse = warehouseItem.Warehouse.Name
                    Else
                        ' Stock Item is held at more than one Warehouse - required field.
                        AddMessage("WarehouseRequired")
                        result = False
                    End If
                End If
            End If

            ' The quantity is checked even when the warehouse already failed, so both messages can
            ' be reported before returning.
            If Not ValidateLineQuanity(copyFrom.LineQuantity) Then
                result = False
            End If

            ' IN/102640 Stop processing standard item line if failed validation.
            If result = False Then
                Return result
            End If

            ' Get the warehouse
            If (warehouseItem Is Nothing) Then
                ' Looks up the warehouse by name for this stock item. A quotation may continue
                ' with no warehouse item, but an order may not.
                warehouseItem = WarehouseSDAO.FindWarehouseByStockItem(copyFrom.Warehouse, stockItem)
                If warehouseItem Is Nothing AndAlso (Not TypeOf copyFrom.OrderDTO Is QuotationDTO) Then
                    Me.MessageParameters = (New String() {copyFrom.Code, copyFrom.Warehouse}).ToList
                    AddMessage("InvalidWarehouse")
                    result = False
                End If
            End If

            ' IN/102640 Stop processing standard item line if failed validation.
            If result = False Then
                Return result
            End If

            ' Registered before Item and WarehouseItem are assigned, so if those assignments raise
            ' these Sage exceptions they are treated as warnings on this line.
            Sage.Accounting.Application.AllowableWarnings.Add(sopLine, GetType(Sage.Accounting.Exceptions.Ex20701Exception))
            Sage.Accounting.Application.AllowableWarnings.Add(sopLine, GetType(Sage.Accounting.Exceptions.Ex20702Exception))

            Try
                ' Set the stock item first
                sopLine.Item = stockItem
                ' Then set the warehouse
                ' IN/102640 Do not reset warehouse for quotations.
                If (Not TypeOf copyFrom.OrderDTO Is QuotationDTO) OrElse warehouseItem IsNot Nothing Then
                    sopLine.WarehouseItem = warehouseItem
                End If
            Catch ex As Sage.Accounting.Exceptions.StockItemHoldingInsufficientException
                ' This exception can be thrown in three different places
                ' One in Item property, one in Warehouse and the other in WarehouseItem
                ' We will sink this exception if an overdraw nominal is property set.
                If Me.IgnoreWarning(copyFrom, "InsufficientQuantity", copyFrom.Code, copyFrom.Warehouse) Then
                    ' The same accept-or-fail decision as for the quantity applies to the
                    ' insufficient-holding exception raised by the item or warehouse assignment.
                    Sage.Accounting.Application.AllowableWarnings.Add(sopLine, GetType(Sage.Accounting.Exceptions.StockItemHoldingInsufficientException))
                Else
                    result = False
                End If
            End Try

            ' D365 and Sage200 -- Dynamics - Default Weight on Sales Order Line 
            If copyFrom.SellingUnitWeight.HasValue Then
                ' A supplied weight replaces the line's weight only when it is non-zero and
                ' different. A value of 0 keeps the weight the line already has.
                If copyFrom.SellingUnitWeight.Value <> 0 _
                    AndAlso copyFrom.SellingUnitWeight.Value <> sopLine.SellingUnitWeight Then

                    sopLine.SellingUnitWeight = copyFrom.SellingUnitWeight.Value
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' Overridable hook for finding the stock item. The default looks it up by the line's code
        ''' through StockSDAO and may return Nothing.
        ''' </summary>
        Protected Overridable Function GetStockItem(copyFrom As Types.SalesOrder.Detail.SalesOrderItemDTO) As Sage.Accounting.Stock.StockItem
            Dim stockItem As Sage.Accounting.Stock.StockItem

            stockItem = StockSDAO.GetStockItem(copyFrom.Code)
            Return stockItem
        End Function

        ''' <summary>
        ''' Order of precedence: the DTO's description; then the item's Description, if it is
        ''' non-blank and UseDescriptionOnDocs is set; otherwise the item's Name.
        ''' </summary>
        Private Sub PopulateItemDescription(ByVal sopLine As SOPStandardItemLine, ByVal copyFrom As SalesOrderItemDTO)

            If Not String.IsNullOrWhiteSpace(copyFrom.ItemDescription) Then
                sopLine.ItemDescription = copyFrom.ItemDescription
            Else
                If Not String.IsNullOrWhiteSpace(sopLine.Item.Description) Then
                    If sopLine.Item.UseDescriptionOnDocs Then
                        sopLine.ItemDescription = sopLine.Item.Description
                    Else
                        sopLine.ItemDescription = sopLine.Item.Name
                    End If
                Else
                    sopLine.ItemDescription = sopLine.Item.Name
                End If
            End If

        End Sub

        ''' <summary>
        ''' Runs only when the DTO names a selling unit. The selling unit is applied only for
        ''' product groups that sell in multiple units. A pricing unit is applied whenever one is
        ''' given, as long as the selling unit did not fail.
        ''' </summary>
        Private Function PopulateUnits(ByVal standardLine As SOPStandardItemLine, ByVal copyFrom As SalesOrderItemDTO, ByVal sopOrder As SOPOrderReturn) As Boolean
            Dim result As Boolean = True
            If Not String.IsNullOrWhiteSpace(copyFrom.Unit) Then
                If standardLine.Item.ProductGroup.SellPricesUseMultUnits Then
                    ' Units are looked up by unit name within the line's stock code. An unknown
                    ' name gives InvalidSellingUnit, with the name as its parameter.
                    Dim stockUnit As StockItemUnit = SalesOrderSDAO.FindStockUnit(copyFrom.Unit, copyFrom.Code)
                    If stockUnit Is Nothing Then
                        Me.MessageParameters = (New String() {copyFrom.Unit}).ToList
                        AddMessage("InvalidSellingUnit")
                        result = False
                    Else
                        ' ### CSO DSL MODIFICATION BEGIN CSO4331 ###
                        standardLine.SellingUnit = stockUnit
                        ' ### CSO DSL MODIFICATION END CSO4331 ###
                    End If
                End If
                If result AndAlso Not String.IsNullOrWhiteSpace(copyFrom.SellingPriceUnit) Then
                    Dim pricingUnit As StockItemUnit = SalesOrderSDAO.FindStockUnit(copyFrom.SellingPriceUnit, copyFrom.Code)
                    If pricingUnit Is Nothing Then
                        Me.MessageParameters = (New String() {copyFrom.SellingPriceUnit}).ToList
                        AddMessage("InvalidSellingUnit")
                        result = False
                    Else
                        standardLine.PricingUnit = pricingUnit
                    End If
                End If
                If result Then
                    ' The quantity is assigned again after the units change, so the DTO's quantity
                    ' is the last value written to the line.
                    standardLine.LineQuantity = CDec(copyFrom.LineQuantity)
                End If
            End If
            Return result
        End Function

        ''' <summary>
        ''' Never fails. A fulfilment name is applied only when the order's user may override the
        ''' fulfilment method; otherwise it is dropped without a message.
        ''' </summary>
        Private Function PopulateFulfilment(ByVal standardLine As SOPStandardItemLine, ByVal copyFrom As SalesOrderItemDTO, ByVal sopOrder As SOPOrderReturn) As Boolean
            If Not String.IsNullOrWhiteSpace(copyFrom.Fulfilment) Then
                If sopOrder.SOPUserPermission.OverrideFulfilmentMethod Then
                    standardLine.FulfilmentMethod = SalesOrderSDAO.FindFulfilment(copyFrom.Fulfilment)
                End If
            End If
            Return True
        End Function

        Protected Overloads Overrides Function PopulatePrices( _
                ByVal sopOrder As SOPOrderReturn, _
                ByVal sopOrderLine As SOPOrderReturnLine, _
                ByVal copyFrom As OrderFreeTextDTO) As Boolean

            ' Customer payment lines always get a unit price, 0 if none was given. Other lines
            ' take the DTO price only when the user may override prices and a price is supplied;
            ' otherwise the line's own price stays.
            If copyFrom.LineType = LineType.CustomerPayment OrElse (sopOrder.SOPUserPermission.OverridePricesDiscounts AndAlso copyFrom.UnitPrice.HasValue) Then

                If copyFrom.LineType = LineType.CustomerPayment Then
                    If Not copyFrom.UnitPrice.HasValue Then
                        copyFrom.UnitPrice = 0
                    End If
                End If
                Sage.Accounting.Application.AllowableWarnings.Add(sopOrderLine, GetType(Sage.Accounting.Exceptions.Ex20319Exception))                             '        'Probably don't want this permission to change individual line.
                sopOrderLine.UnitSellingPrice = copyFrom.UnitPrice.Value
            End If

            ' Cost price is overridden only with permission and a positive value, so a cost of 0
            ' or less is ignored. The method always returns True.
            If sopOrder.SOPUserPermission.OverrideCostPrice Then
                If copyFrom.UnitCost.HasValue Then
                    If copyFrom.UnitCost.Value > 0 Then
                        sopOrderLine.CostPrice = copyFrom.UnitCost.Value
                    End If
                End If
            End If

            Return True

        End Function

        ''' <summary>
        ''' With UseSameCCDeptAsCustomer set, the customer's codes are used. Otherwise the first
        ''' item nominal code with sales usage supplies the reference, cost centre and department.
        ''' If no code has sales usage, the DTO's nominal account is left unchanged.
        ''' </summary>
        Protected Overrides Sub PopulateDefaultNominalCodes(ByVal salesOrderLine As OrderFreeTextDTO, ByVal sopLine As SOPOrderReturnLine, ByVal sopSetting As SOPSetting)
            If sopSetting.UseSameCCDeptAsCustomer Then
                ' populate NominalAccount with customer values
                PopulateCustomerDefaultNominalCodes(salesOrderLine, sopLine)
            Else
                ' The cast assumes the line passed in is a standard item line; any other line type
                ' raises InvalidCastException here.
                For Each nominalCode As Sage.Accounting.Stock.StockItemNominalCode In CType(sopLine, Sage.Accounting.SOP.SOPStandardItemLine).Item.NominalCodes
                    If nominalCode.NominalUsageType = Sage.Accounting.Stock.NominalUsageTypeEnum.EnumNominalUsageTypeSales Then
                        salesOrderLine.NominalAccountDTO.AccountReference = nominalCode.NominalCode.NominalSpecification.Reference
                        salesOrderLine.NominalAccountDTO.CostCentre = nominalCode.NominalCode.NominalSpecification.CostCentre
                        salesOrderLine.NominalAccountDTO.Department = nominalCode.NominalCode.NominalSpecification.Department
                        Return
                    End If
                Next
            End If
        End Sub

    End Class

End Namespace
