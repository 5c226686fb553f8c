' Validates one purchase order detail DTO against Sage 200 and, as it goes, copies the DTO's
' values onto the Sage order line held in its SageObject. InternalValidate skips deleted or
' ignored lines and rejects a warehouse given without an item code. It then sends the line to the
' routine for its line type. Each routine reports failures through AddMessage and returns False,
' and writes to the Sage line only once its own checks have passed. Standard lines look up the
' stock item, warehouse and units through data-access objects that are resolved from
' InstancesManager on first use unless a caller sets them first. AmendStockAllocationCustomer is a
' separate public routine that the validation path never calls.
Imports Prilelia.API.Common
Imports Prilelia.API.Common.Validation
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Utility
Imports Prilelia.Sage200.Server.Validation
Imports Sage.Accounting.Exceptions
Imports Sage.Accounting.OrderProcessing
Imports Sage.Accounting.POP
Imports Sage.Accounting.Stock
Imports Sage.ObjectStore

Namespace Prilelia.Sage200.Finance.Server.Validation.Detail

    Public Class DetailRequiredValidator
        Inherits DTOValidatorBase(Of PurchaseOrderDetailDTO)

        ''' <summary>
        ''' Backing fields for the data-access properties below; Nothing means the next Get resolves
        ''' a new instance from InstancesManager.
        ''' </summary>
        Private _purchaseOrderSDAO As POP.IPurchaseOrderSDAO
        Private _stockSDAO As Stock.IStockSDAO
        Private _warehouseSDAO As Stock.IWarehouseSDAO

        ''' <summary>
        ''' Lazily resolved on first Get and cached afterwards; the setter lets a caller supply its
        ''' own instance, and setting Nothing makes the next Get resolve again.
        ''' </summary>
        Public Property PurchaseOrderSDAO As POP.IPurchaseOrderSDAO
            Get
                If _purchaseOrderSDAO Is Nothing Then
                    _purchaseOrderSDAO = InstancesManager.Resolve(Of POP.IPurchaseOrderSDAO)("IPurchaseOrderSDAO")
                End If

                Return _purchaseOrderSDAO
            End Get
            Set(value As POP.IPurchaseOrderSDAO)
                _purchaseOrderSDAO = value
            End Set
        End Property

        Public Property StockSDAO As Stock.IStockSDAO
            Get
                If _stockSDAO Is Nothing Then
                    _stockSDAO = InstancesManager.Resolve(Of Stock.IStockSDAO)("IStockSDAO")
                End If

                Return _stockSDAO
            End Get
            Set(value As Stock.IStockSDAO)
                _stockSDAO = value
            End Set
        End Property

        Public Property WarehouseSDAO As Stock.IWarehouseSDAO
            Get
                If _warehouseSDAO Is Nothing Then
                    _warehouseSDAO = InstancesManager.Resolve(Of Stock.IWarehouseSDAO)("IWarehouseSDAO")
                End If

                Return _warehouseSDAO
            End Get
            Set(value As Stock.IWarehouseSDAO)
                _warehouseSDAO = value
            End Set
        End Property

#Region "Validation Methods"

        ''' <summary>
        ''' Created on first read of GetInstance and reused afterwards, so every caller shares one
        ''' validator and its cached data-access objects.
        ''' </summary>
        Private Shared _instance As IDTOValidator
        Public Shared ReadOnly Property GetInstance As IDTOValidator
            Get
                If _instance Is Nothing Then
                    _instance = New DetailRequiredValidator()
                End If
                Return _instance
            End Get
        End Property

        Protected Overrides Function InternalValidate(objectToValidate As PurchaseOrderDetailDTO) As Boolean
            ' Deleted or ignored lines pass at once, with no checks and no writes to the Sage
            ' line.
            If objectToValidate.IsDeleted OrElse objectToValidate.IsIgnored Then
                Return True
            End If

            ' A warehouse needs an item code, e.g. Code "" with Warehouse "Main" adds
            ' InvalidUseOfWarehouse before the line type is examined.
            If String.IsNullOrWhiteSpace(objectToValidate.Code) AndAlso Not String.IsNullOrWhiteSpace(objectToValidate.Warehouse) Then
                AddMessage("InvalidUseOfWarehouse")
                Return False
            End If

            Dim validLine As Boolean = True

            Try
                ' Each handler gets SageObject as the line class for its type; any line type not
                ' listed leaves validLine True.
                Select Case DirectCast(objectToValidate.SageObject, POPOrderReturnLine).LineType
                    Case LineTypeEnum.EnumLineTypeStandard
                        validLine = ValidateStandardLine(objectToValidate.SageObject, objectToValidate)
                    Case LineTypeEnum.EnumLineTypeCharge
                        validLine = ValidAdditionalChargeLine(objectToValidate.SageObject, objectToValidate)
                    Case LineTypeEnum.EnumLineTypeFreeText
                        validLine = ValidateFreeTextLine(objectToValidate.SageObject, objectToValidate)
                    Case LineTypeEnum.EnumLineTypeComment
                        validLine = ValidateCommentLine(objectToValidate.SageObject, objectToValidate)
                End Select
            Catch ex As SageAccountingException
                ' The Sage exception text goes into MessageParameters before the Generic message
                ' is added, so the line is reported invalid instead of the exception propagating;
                ' any other exception is rethrown.
                MessageParameters = New String() {ex.Message}.ToList()
                AddMessage("Generic")
                validLine = False
            Catch ex As Exception
                Throw
            End Try

            Return validLine
        End Function

        ''' <summary>
        ''' Lookups run first: stock item by code, then warehouse, then quantity. Each of those
        ''' returns False early, before anything is written to the line, while a unit failure later
        ''' still lets the remaining fields be written.
        ''' </summary>
        Private Function ValidateStandardLine(standardLine As POPStandardItemLine, objectToValidate As PurchaseOrderDetailDTO) As Boolean
            Dim validLine As Boolean = True
            Dim stockItem As StockItem = StockSDAO.GetStockItem(objectToValidate.Code)
            If (stockItem Is Nothing) Then
                AddMessage("InvalidCode", objectToValidate.Code)
                Return False
            End If

            ' GetWarehouse adds its own message whenever it returns Nothing, so none is added
            ' here.
            Dim warehouseItem As WarehouseItem = GetWarehouse(objectToValidate, stockItem)
            If warehouseItem Is Nothing Then
                Return False
            End If

            If Not ValidateLineQuanity(objectToValidate.LineQuantity) Then
                Return False
            End If

            If Not validLine Then
                Return validLine
            End If

            ' Narrows the stock item's warehouse query to the chosen warehouse key before the item
            ' is assigned to the line.
            stockItem.Warehouses.Query.Filters.Add(New Filter("Warehouse", warehouseItem.WarehouseDbKey))
            standardLine.Item = stockItem
            If warehouseItem IsNot Nothing Then
                objectToValidate.WarehouseItem = warehouseItem
                standardLine.WarehouseItem = warehouseItem
            End If

            ' Registers exception types as allowable warnings for this line before its quantity is
            ' assigned below.
            Sage.Accounting.Application.AllowableWarnings.Add(standardLine, GetType(StockItemHoldingInsufficientException))

            ' The cancelled-line warning is only allowed when the POP ledger is set to record
            ' cancelled order lines.
            If standardLine.POPOrderReturn.POPLedger.Setting.RecordCancelledOrdLines Then
                Sage.Accounting.Application.AllowableWarnings.Add(standardLine, GetType(Ex20284Exception))
            End If

            ' Runs after Item is assigned, so the units it compares against are the line's current
            ' ones; a failure marks the line invalid but does not stop the assignments below.
            If Not SetBuyingUnits(objectToValidate, standardLine) Then
                validLine = False
            End If

            standardLine.SupplierPartRef = objectToValidate.PartReference
            Sage.Accounting.Application.AllowableWarnings.Add(standardLine, GetType(Ex20378Exception))
            ' Value cannot be missing here because ValidateLineQuanity already rejected Nothing.
            standardLine.LineQuantity = objectToValidate.LineQuantity.Value

            ' Newlines are replaced before the blank check, so the text that is tested is the text
            ' that gets stored.
            If objectToValidate.ItemDescription IsNot Nothing Then
                objectToValidate.ItemDescription = objectToValidate.ItemDescription.ReplaceNewLineCharacter()
            End If

            ' Precedence is DTO description, then the stock description if UseDescriptionOnDocs is
            ' set, then the stock name; e.g. blank DTO text and UseDescriptionOnDocs False gives
            ' the item's Name.
            If Not String.IsNullOrWhiteSpace(objectToValidate.ItemDescription) Then
                standardLine.ItemDescription = objectToValidate.ItemDescription
            ElseIf Not String.IsNullOrWhiteSpace(stockItem.Description) AndAlso stockItem.UseDescriptionOnDocs Then
                standardLine.ItemDescription = stockItem.Description
            Else
                standardLine.ItemDescription = stockItem.Name
            End If

            Return validLine
        End Function

        ''' <summary>
        ''' Fills in the DTO's Warehouse when it is blank: first from the order's SupplyFrom,
        ''' otherwise from the item's only location. In the second case that location is returned at
        ''' once without any name lookup.
        ''' </summary>
        Private Function GetWarehouse(objectToValidate As PurchaseOrderDetailDTO, stockItem As StockItem) As WarehouseItem
            Dim warehouseItemDetail As WarehouseItem = Nothing

            If String.IsNullOrWhiteSpace(objectToValidate.Warehouse) Then
                If Not String.IsNullOrWhiteSpace(objectToValidate.OrderDTO.SupplyFrom) Then
                    objectToValidate.Warehouse = objectToValidate.OrderDTO.SupplyFrom
                ElseIf stockItem.Locations.Count = 1 Then
                    warehouseItemDetail = stockItem.Locations(0).WarehouseItem
                    objectToValidate.Warehouse = warehouseItemDetail.Warehouse.Name
                    Return warehouseItemDetail
                End If
            End If

            ' By this point a ledger using multiple locations must have a warehouse name, either
            ' given or derived above.
            If String.IsNullOrWhiteSpace(objectToValidate.Warehouse) AndAlso stockItem.StockLedger.Setting.UseMultipleLocations Then
                AddMessage("WarehouseRequired")
                Return Nothing
            End If

            If warehouseItemDetail Is Nothing Then
                ' With multiple locations the name is looked up against this stock item; otherwise
                ' the name is ignored and the item's first location is used.
                If stockItem.StockLedger.Setting.UseMultipleLocations Then
                    warehouseItemDetail = WarehouseSDAO.FindWarehouseByStockItem(objectToValidate.Warehouse, stockItem)
                Else
                    If stockItem.Locations.Count = 0 Then
                        AddMessage("WarehouseRequired")
                        Return Nothing
                    Else
                        warehouseItemDetail = stockItem.Locations(0).WarehouseItem
                    End If
                End If
                ' A failed name lookup adds InvalidWarehouse with the warehouse name and the item
                ' code as parameters.
                If warehouseItemDetail Is Nothing Then
                    AddMessage("InvalidWarehouse", objectToValidate.Warehouse, objectToValidate.Code)

                    Return Nothing
                End If
            End If

            Return warehouseItemDetail
        End Function

        ''' <summary>
        ''' Each unit is changed only when the DTO names one that differs from the line's current
        ''' unit. The unit must exist for the item code, and the product group must allow multiple
        ''' units. Both checks always run, so one call can report two messages.
        ''' </summary>
        Private Function SetBuyingUnits(objectToValidate As PurchaseOrderDetailDTO, popLine As POPStandardItemLine) As Boolean

            Dim validLine As Boolean = True

            If Not String.IsNullOrWhiteSpace(objectToValidate.Unit) AndAlso objectToValidate.Unit <> popLine.BuyingUnit.Unit.Name Then
                Dim unit As StockItemUnit = PurchaseOrderSDAO.FindStockUnit(objectToValidate.Unit, objectToValidate.Code)
                If unit Is Nothing Then
                    AddMessage("InvalidBuyingUnit", objectToValidate.Unit)
                    validLine = False
                ElseIf Not popLine.Item.ProductGroup.BuyQuantsUseMultUnits Then
                    AddMessage("CannotChangeBuyingQuantitiesUnits", objectToValidate.Code)
                    validLine = False
                Else
                    popLine.BuyingUnit = unit
                End If
            End If

            ' SellingPriceUnit on the DTO maps to the line's PricingUnit and is governed by the
            ' group's BuyPricesUseMultUnits flag.
            If Not String.IsNullOrWhiteSpace(objectToValidate.SellingPriceUnit) AndAlso objectToValidate.SellingPriceUnit <> popLine.PricingUnit.Unit.Name Then
                Dim unit As StockItemUnit = PurchaseOrderSDAO.FindStockUnit(objectToValidate.SellingPriceUnit, objectToValidate.Code)

                If unit Is Nothing Then
                    AddMessage("InvalidSellingUnit", objectToValidate.SellingPriceUnit)
                    validLine = False
                ElseIf Not popLine.Item.ProductGroup.BuyPricesUseMultUnits Then
                    AddMessage("CannotChangeBuyingPriceUnits", objectToValidate.Code)
                    validLine = False
                Else
                    popLine.PricingUnit = unit
                End If
            End If

            Return validLine
        End Function

        ''' <summary>
        ''' The charge is found by filtering POPAdditionalCharges on Code and taking First; when
        ''' none matches, InvalidCode is added and the line is left untouched.
        ''' </summary>
        Private Function ValidAdditionalChargeLine(additionalChargeLine As POPAdditionalChargeLine, objectToValidate As PurchaseOrderDetailDTO) As Boolean
            Dim validLine As Boolean = True
            Dim popAdditionalCharges As New POPAdditionalCharges()
            popAdditionalCharges.Query.Filters.Add(New Filter("Code", objectToValidate.Code))
            Dim additionalCharge As POPAdditionalCharge = popAdditionalCharges.First

            If (additionalCharge Is Nothing) Then
                AddMessage("InvalidCode",
                    objectToValidate.Code)
                validLine = False
            End If

            If Not validLine Then
                Return validLine
            End If

            additionalChargeLine.StoredCharge = additionalCharge

            additionalChargeLine.LineQuantity = objectToValidate.LineQuantity.Value
            ' A blank or missing description falls back to the stored charge's Name.
            If objectToValidate.ItemDescription IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(objectToValidate.ItemDescription) Then
                additionalChargeLine.ItemDescription = objectToValidate.ItemDescription
            Else
                additionalChargeLine.ItemDescription = additionalChargeLine.StoredCharge.Name
            End If

            Return validLine
        End Function

        ''' <summary>
        ''' The description and quantity are both checked before the early return, so a blank
        ''' description with quantity 0 reports both ItemDescriptionRequired and
        ''' LineQuantityRequired.
        ''' </summary>
        Private Function ValidateFreeTextLine(freeTextLine As POPFreeTextLine, objectToValidate As PurchaseOrderDetailDTO) As Boolean
            Dim validLine As Boolean = True

            If Not ValidateItemDescription(objectToValidate.ItemDescription) Then
                validLine = False
            End If

            If Not ValidateLineQuanity(objectToValidate.LineQuantity) Then
                Return False
            End If

            If Not validLine Then
                Return validLine
            End If

            freeTextLine.ItemDescription = objectToValidate.ItemDescription
            freeTextLine.LineQuantity = objectToValidate.LineQuantity.Value
            ' The DTO's SellingPriceUnit is stored only as free-text BuyingUnitDescription, since
            ' a free-text line has no stock unit to look up.
            If Not String.IsNullOrWhiteSpace(objectToValidate.SellingPriceUnit) Then
                freeTextLine.BuyingUnitDescription = objectToValidate.SellingPriceUnit
            End If
            Return validLine
        End Function

        ''' <summary>
        ''' Comment lines need only a non-blank description; their quantity is never checked.
        ''' </summary>
        Private Function ValidateCommentLine(commentLine As POPCommentLine, objectToValidate As PurchaseOrderDetailDTO) As Boolean
            If Not ValidateItemDescription(objectToValidate.ItemDescription) Then
                Return False
            End If
            commentLine.ItemDescription = objectToValidate.ItemDescription

            Return True
        End Function

        Private Function ValidateItemDescription(itemDescription As String) As Boolean
            If String.IsNullOrWhiteSpace(itemDescription) Then
                AddMessage("ItemDescriptionRequired")
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Nothing and zero are rejected, while negative quantities pass.
        ''' </summary>
        Private Function ValidateLineQuanity(lineQuantity As Decimal?) As Boolean
            If Not lineQuantity.HasValue OrElse lineQuantity.Value = 0 Then
                AddMessage("LineQuantityRequired")
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Finds the stock item by the line's item code and fetches the supplier by the order's
        ''' supplier reference. It then posts a stock allocation adjustment dated today, setting a
        ''' fixed new quantity on allocations whose AdjustmentDescription equals a fixed text.
        ''' Nothing is posted when the item or supplier is not found.
        ''' </summary>
        Public Sub AmendStockAllocationCustomer(standardLine As POPStandardItemLine)
            Dim stockItems As New StockItems
            stockItems.Query.Filters.Add(New Filter("Code", standardLine.ItemCode))
            stockItems.Find()
            If Not stockItems.First Is Nothing Then
                Dim stockItem As StockItem = stockItems.First
                Dim supplier As Sage.Accounting.PurchaseLedger.Supplier = Sage.Accounting.PurchaseLedger.SupplierFactory.Factory.Fetch(standardLine.POPOrderReturn.Supplier.Reference)

                If Not supplier Is Nothing Then
                    Dim adjustment As Sage.Accounting.Stock.StockAllocationAdjustment = New Sage.Accounting.Stock.StockAllocationAdjustment()
                    Try
                        adjustment.AdjustmentDate = DateTimeProvider.Today
                        adjustment.AdjustmentDescription = "adjustment"
                        adjustment.StockItem = stockItem

                        ' Fills Allocations for the chosen stock item so the loop below has
                        ' entries to match.
                        adjustment.PopulateAllocations()

                        For Each x As Sage.Accounting.Stock.StockAllocationAdjustmentItem In adjustment.Allocations
                            If x.AdjustmentDescription = "ABB001 - ABC123" Then
                                x.NewQuantity = 2
                            End If
                        Next

                        Call adjustment.Post()

                    Catch ex As Exception
                        Throw
                    Finally
                        ' The adjustment is disposed whether Post succeeds or throws.
                        adjustment.Dispose()
                    End Try
                End If
                supplier.Dispose()
                stockItem.Dispose()
            End If
            ' The query collection is disposed whether or not an item was found.
            stockItems.Dispose()

        End Sub

#End Region

    End Class

End Namespace
