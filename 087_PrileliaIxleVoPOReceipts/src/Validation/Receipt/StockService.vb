' Looks up the item a purchase order line buys and works out its price and buying unit: a stock
' item when a warehouse is given, otherwise a service. GetItem caches the stock, service and
' supplier records in fields and sets _isStock. GetPrice and GetBuyUnits then read those fields,
' so GetItem must run first on the same instance. GetPrice fills the shared price, price-unit and
' unit-ratio fields from a supplier price list, supplier information or the item's own costs, as
' the POPRICING policy and the data allow. As a validator, it only resolves the item and fails
' when none is found.
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.POData
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.POReceipts.Stock
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Distribution.Types.Receipts

Namespace Validation.Receipt
    Public Class StockService
        Inherits POReceiptValidator
        'Fields
        Private _poServiceDto As POServiceDTO
        ''' <summary>
        ''' Records from the latest GetItem call; a successful call sets the stock record or the
        ''' service record, matching _isStock.
        ''' </summary>
        Private _stStockPoDto As STStockPODTO
        Private _poSuppInfDto As POSuppInfDTO
        Private _isStock As Boolean
        ''' <summary>
        ''' Pricing results shared by GetPrice, its price-list helper and GetBuyUnits; _isLocalPrice
        ''' is left False only when the price came from a price list or from supplier information.
        ''' </summary>
        Private _unitQtyPerPrice As Double
        Private _isLocalPrice As Boolean
        Private _listPriceInPricingUnits As Double
        Private _priceUnit As String = ""
        'Daos
        Private _poSuppInfDAO As IPOSuppInfDAO
        Private _stStockPODAO As ISTStockPODAO
        Private _poServiceDAO As IPOServiceDAO
        'Properties
        Public Property POSuppInfDAO() As IPOSuppInfDAO
            Get
                Return _poSuppInfDAO
            End Get
            Set(ByVal Value As IPOSuppInfDAO)
                _poSuppInfDAO = Value
            End Set
        End Property
        Public Property STStockPODAO() As ISTStockPODAO
            Get
                Return _stStockPODAO
            End Get
            Set(ByVal Value As ISTStockPODAO)
                _stStockPODAO = Value
            End Set
        End Property
        Public Property POServiceDAO() As IPOServiceDAO
            Get
                Return _poServiceDAO
            End Get
            Set(ByVal Value As IPOServiceDAO)
                _poServiceDAO = Value
            End Set
        End Property
        Private _getSupplierInformation As Boolean = True
        Public Property GetSupplierInformation() As Boolean
            Get
                Return _getSupplierInformation
            End Get
            Set(ByVal value As Boolean)
                _getSupplierInformation = value
            End Set
        End Property
        Protected Overrides Function InternalValidate(ByVal poReceiptDTO As POReceiptDTO) As Boolean
            ' Turns supplier lookup off for this and every later GetItem call on this instance.
            ' The item then keeps its own descriptions, and GetPrice cannot use the
            ' supplier-information price.
            GetSupplierInformation = False
            poReceiptDTO.BoughtItem = GetItem(poReceiptDTO.PODetail.Product, poReceiptDTO.PODetail.Warehouse, poReceiptDTO.POReceiptBatchDTO.Supplier)
            ' Failure comes only from GetItem not finding the item, and GetItem has already added
            ' the message.
            Return poReceiptDTO.BoughtItem IsNot Nothing
        End Function

        Public Function GetItem(ByVal itemCode As String, ByVal warehouse As String, ByVal supplier As String) As BoughtItem
            _poServiceDto = Nothing
            _stStockPoDto = Nothing
            _poSuppInfDto = Nothing
            If GetSupplierInformation Then
                _poSuppInfDto = POSuppInfDAO.GetData(warehouse, itemCode, supplier)
            End If
            Dim baseItem As BoughtItem
            ' A non-blank warehouse means a stock item; a blank or whitespace warehouse means a
            ' service, so the same code is looked up in different places.
            If Not String.IsNullOrWhiteSpace(warehouse) Then
                _stStockPoDto = STStockPODAO.GetData(warehouse, itemCode)
                If _stStockPoDto Is Nothing Then
                    AddMessage("stockServiceProductNotFound")
                    Return Nothing
                End If
                baseItem = _stStockPoDto
                _isStock = True
            Else
                _poServiceDto = POServiceDAO.GetData(itemCode)
                If _poServiceDto Is Nothing Then
                    AddMessage("stockServiceServiceNotFound")
                    Return Nothing
                End If
                baseItem = _poServiceDto
                _isStock = False
            End If
            ' When supplier information was found, its non-blank descriptions replace the item's
            ' own.
            If _poSuppInfDto IsNot Nothing Then
                If Not APIUtils.IsBlank(_poSuppInfDto.Description) Then
                    baseItem.Description = _poSuppInfDto.Description
                End If
                If Not APIUtils.IsBlank(_poSuppInfDto.LongDescription) Then
                    baseItem.LongDescription = _poSuppInfDto.LongDescription
                End If
            End If
            ' A blank item unit falls back to the STUNITDEF policy so later unit and price logic
            ' has a unit.
            If APIUtils.IsBlank(baseItem.UnitCode) Then
                baseItem.UnitCode = CType(SageConfig, IPolicy).GetString("STUNITDEF")
            End If
            If _stStockPoDto IsNot Nothing Then
                ' POGRNVAL CURRENT or EXPECTED makes the stock cost external; every other value,
                ' including STANDARD and ACTUAL, uses standard cost.
                Dim sProcess As String = CType(SageConfig, IPolicy).GetString("POGRNVAL")
                Select Case sProcess
                    Case "CURRENT", "EXPECTED"
                        _stStockPoDto.ItemCosts.CostMode = ItemCosts.CostModeEnum.External
                    Case Else
                        _stStockPoDto.ItemCosts.CostMode = ItemCosts.CostModeEnum.Standard
                End Select
            End If

            Return baseItem
        End Function
        ''' <summary>
        ''' Maps a cost-type key to a cost mode; LAST shares External with CURRENT, and an unknown
        ''' key leaves the mode unchanged.
        ''' </summary>
        Private Sub SetCostType(ByVal costTypeKey As String, ByVal costArray As ItemCosts)
            'SetCostType
            Select Case costTypeKey
                Case "CURRENT", "LAST"
                    costArray.CostMode = ItemCosts.CostModeEnum.External
                Case "STANDARD"
                    costArray.CostMode = ItemCosts.CostModeEnum.Standard
                Case "EXPECTED"
                    costArray.CostMode = ItemCosts.CostModeEnum.[Expected]
            End Select
        End Sub
        ''' <summary>
        ''' Returns the list price in pricing units and fills what it can of _priceUnit,
        ''' _unitQtyPerPrice and _isLocalPrice. Policy P tries the price list for the given date,
        ''' and policy S uses supplier information if GetItem fetched it. Without either, a service
        ''' uses its own cost. A stock item uses its cost under the POCOSTTYPE mode, or under
        ''' STCOSTTYPE when that read fails or EXPECTED is chosen with a zero expected total.
        ''' </summary>
        Public Function GetPrice(ByVal boughtItem As BoughtItem, ByRef priceList As String, ByRef datPrice As Date) As Double
            GetPrice = 0
            'clear the flag that tells if Ok using the cost from the product
            Dim bGetCostOK As Boolean
            'get the costing type from the sageconfig
            'Client wants item price suggested from supplier info
            Dim costTypeKey As String = CType(SageConfig, IPolicy).GetString("POPRICING")
            bGetCostOK = False

            _isLocalPrice = True
            'get  price
            If costTypeKey = "P" Then
                'Copy in code to handle pricing by price list
                'Get the price list code from the PO line
                If Not String.IsNullOrWhiteSpace(priceList) AndAlso GetPriceListPriceInPricingUnits(boughtItem.ItemCode, boughtItem.Supplier, priceList, datPrice) Then
                    bGetCostOK = True
                End If
            ElseIf costTypeKey = "S" And _poSuppInfDto IsNot Nothing Then
                _listPriceInPricingUnits = _poSuppInfDto.Cost
                _priceUnit = _poSuppInfDto.UnitCode
                _unitQtyPerPrice = _poSuppInfDto.UnitQuantityCost
                bGetCostOK = True
            End If

            If bGetCostOK Then
                _isLocalPrice = False
            Else
                If _isStock = False Then
                    ' Service pricing reads _poServiceDto, which GetItem set for a non-stock item.
                    _listPriceInPricingUnits = _poServiceDto.Cost
                    _priceUnit = boughtItem.UnitCode
                Else
                    Dim bkExp = False
                    ' An error reading POCOSTTYPE is passed over rather than thrown. Err.Number
                    ' shows whether reading POCOSTTYPE failed.
                    On Error Resume Next
                    costTypeKey = CType(SageConfig, IPolicy).GetString("POCOSTTYPE")
                    Dim costTypeReadOk As Boolean = (Err.Number = 0)
                    On Error GoTo 0
                    If costTypeReadOk Then
                        SetCostType(costTypeKey, _stStockPoDto.ItemCosts)
                        ' A zero expected cost counts as no cost, so the STCOSTTYPE mode is tried
                        ' below, and the Costs.Total read next is then replaced.
                        If costTypeKey = "EXPECTED" And APIUtils.IsZero(_stStockPoDto.ItemCosts.Expected.Total) Then
                            bkExp = True
                        End If
                        _listPriceInPricingUnits = _stStockPoDto.ItemCosts.Costs.Total
                    Else
                        bkExp = True
                    End If
                    If bkExp Then
                        costTypeKey = CType(SageConfig, IPolicy).GetString("STCOSTTYPE")
                        SetCostType(costTypeKey, _stStockPoDto.ItemCosts)
                        _listPriceInPricingUnits = _stStockPoDto.ItemCosts.Costs.Total
                    End If
                    _priceUnit = boughtItem.UnitCode
                End If
            End If
            'obtain the values for the price unit and ratio
            If APIUtils.IsBlank(_priceUnit) Then
                _priceUnit = boughtItem.UnitCode
            End If
            Return _listPriceInPricingUnits
        End Function
        ''' <summary>
        ''' Gives the buying unit: a stock item's purchase unit or, if that is blank, its stock
        ''' unit; otherwise a service's unit; then STUNITDEF if still blank. Every branch sets
        ''' _unitQtyPerPrice to 1, replacing any ratio a price list stored, so calling it after
        ''' GetPrice changes that ratio.
        ''' </summary>
        Public Function GetBuyUnits() As String
            GetBuyUnits = String.Empty
            'If the item is a stock item use the buy unit defined under its details
            If _isStock = True Then
                If APIUtils.IsBlank(_stStockPoDto.PurchaseUnit) Then
                    GetBuyUnits = _stStockPoDto.UnitCode
                    _unitQtyPerPrice = 1
                Else
                    GetBuyUnits = _stStockPoDto.PurchaseUnit
                    _unitQtyPerPrice = 1
                End If
            Else
                'If the item is a service use the defaulted unit and set the unit quantity per price to 1
                GetBuyUnits = _poServiceDto.UnitCode.TrimEnd()
                _unitQtyPerPrice = 1
            End If
            If APIUtils.IsBlank(GetBuyUnits) Then
                GetBuyUnits = CType(SageConfig, IPolicy).GetString("STUNITDEF")
            End If
            GetBuyUnits = GetBuyUnits.TrimEnd()
        End Function
        ''' <summary>
        ''' Finds the first detail, in list order, whose start and end dates enclose datPrice, with
        ''' both bounds included. Failing that, it uses the first detail whose start date is the
        ''' sentinel checked below as the all-time price. Returns True only when a detail was found;
        ''' it stores that detail's price, plus the list's unit and ratio when the list has a unit
        ''' code.
        ''' </summary>
        Private Function GetPriceListPriceInPricingUnits(ByRef product As String, ByVal supplier As String, ByRef PriceList As String, ByRef datPrice As Date) As Boolean
            Dim poPriceDetailDTO As POPriceDetailDTO = Nothing
            ' The sentinel date means the caller set no price date, so the lookup throws rather
            ' than searching.
            If datPrice = New Date(1900, 1, 1) Then
                'No Receipt Date has been set 
                Throw New ApplicationException("No ReceiptPrice list date given")
            End If
            Dim poPriceListDto As POPriceListDTO = POPriceListDAO.GetInstance.GetData(supplier, PriceList, product)

            If poPriceListDto IsNot Nothing Then
                'Now loop through the price list to find the price for the given date
                'The is a standard price over all time - specified by a blank Start Date
                For Each poPriceDetail As POPriceDetailDTO In poPriceListDto.POPriceDetails
                    If poPriceDetail.StartDate <= datPrice And poPriceDetail.EndDate >= datPrice Then
                        poPriceDetailDTO = poPriceDetail
                        Exit For
                    End If
                Next
                'if we have a price list and no PriceDetailDTO then look for a standard price
                If poPriceDetailDTO Is Nothing Then
                    For Each poPriceDetail As POPriceDetailDTO In poPriceListDto.POPriceDetails
                        If poPriceDetail.StartDate = New Date(1900, 1, 1) Then
                            poPriceDetailDTO = poPriceDetail
                            Exit For
                        End If
                    Next
                End If
                If poPriceDetailDTO IsNot Nothing Then
                    _listPriceInPricingUnits = poPriceDetailDTO.Price
                    'obtain the values for the price unit and ratio
                    If Not APIUtils.IsBlank(poPriceListDto.UnitCode) Then
                        _priceUnit = poPriceListDto.UnitCode
                        _unitQtyPerPrice = poPriceListDto.UnitQtyPerPrice
                    Else
                    End If
                End If
            End If
            Return (poPriceDetailDTO IsNot Nothing)
        End Function
    End Class

End Namespace
