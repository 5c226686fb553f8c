' Reads suppliers and their stock item links from Sage 200 and turns them into price list DTOs,
' and also supplies the lookup lists for lead time units and price sources. A batch request goes
' through GetSupplierStockItems, which runs GetSupplierStockItem once per fetch DTO. That method
' resolves the supplier with FindSupplier, loads the supplier's item links with
' FindStockItemSupplier, keeps only the links that match the requested codes, and maps each kept
' link with CreateStockItemSupplierDTO. Lead time unit names lose the LeadTimeUnitReplacement text
' on the way out and get it back on the way in, so those three methods must agree. GetInstance
' hands out one shared instance, created the first time it is read.
Imports Sage.ObjectStore
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.PriceList
Imports Prilelia.Sage200.Finance.Server.PurchaseLedger
Imports Prilelia.Sage200.Server.Core
Imports Sage.Accounting.Stock
Imports Sage.Accounting.PurchaseLedger

Namespace Prilelia.Sage200.SupplierPriceList.Server
''' <summary>
''' This class is in charge of all interactions with stocks.
''' </summary>
Public Class SupplierPriceListSDAO
    Inherits SageSDAOBase
    Implements ISupplierPriceListSDAO
    ''' <summary>
    ''' Removed from TimeUnitEnum member names in GetLeadTimeUnits and CreateStockItemSupplierDTO,
    ''' and put back in front by FindLeadTimeUnit, so an emitted unit code parses back to the same
    ''' enum value.
    ''' </summary>
    Private Const LeadTimeUnitReplacement As String = "EnumTimeUnit"

    Private _supplierSDAO As ISupplierSDAO

    ''' <summary>
    ''' Shared by every caller of GetInstance.
    ''' </summary>
    Private Shared _instance As ISupplierPriceListSDAO

    ''' <summary>
    ''' Property Getter / Setter for the Supplier System Data Access Object
    ''' </summary>
    ''' <returns>_supplierSDAO</returns>
    Public Property SupplierSDAO As ISupplierSDAO
        Get
            Return _supplierSDAO
        End Get
        Set(ByVal value As ISupplierSDAO)
            _supplierSDAO = value
        End Set
    End Property

    ''' <summary>
    ''' This property always returns the same instance of the ISupplierPriceListSDAO interface.
    ''' </summary>
    ''' <returns>ISupplierPriceListSDAO</returns>
    Public Shared ReadOnly Property GetInstance As ISupplierPriceListSDAO
        Get
            ' The first read creates the instance, and every later read returns that same object.
            If _instance Is Nothing Then
                _instance = New SupplierPriceListSDAO
            End If
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Get the units allowed for lead times.
    ''' </summary>
    ''' <returns>The formatted list of time units</returns>
    Friend Function GetLeadTimeUnits() As List(Of CodeAndNameDTO) Implements ISupplierPriceListSDAO.GetLeadTimeUnits
        Dim leadTimeUnits As String()
        ' Enum.GetNames returns the names ordered by their underlying values, so the list follows
        ' the enum's numeric order.
        leadTimeUnits = [Enum].GetNames(GetType(TimeUnitEnum))
        ' Each DTO gets the same stripped name as both its Code and its Name, in the same form
        ' CreateStockItemSupplierDTO writes to LeadTimeUnit.
        Return leadTimeUnits.Select(Function(name As String) New CodeAndNameDTO(name.Replace(LeadTimeUnitReplacement, String.Empty), name.Replace(LeadTimeUnitReplacement, String.Empty))).ToList()
    End Function

    ''' <summary>
    ''' Get the units allowed for price source
    ''' </summary>
    ''' <returns>The formatted list of pricing source</returns>
    Friend Function GetPriceSource() As List(Of CodeAndNameDTO) Implements ISupplierPriceListSDAO.GetPriceSource
        Dim priceSource As List(Of CodeAndNameDTO)
        ' Only two sources are offered. Code is the numeric enum value as text and Name is the
        ' bare member identifier, unlike the spaced display text that CreateStockItemSupplierDTO
        ' writes.
        priceSource = New List(Of CodeAndNameDTO) From {
            New CodeAndNameDTO(CInt(PricingSourceEnum.LastBuyingPrice).ToString(), NameOf(PricingSourceEnum.LastBuyingPrice)),
            New CodeAndNameDTO(CInt(PricingSourceEnum.ListPrice).ToString(), NameOf(PricingSourceEnum.ListPrice))
        }

        Return priceSource
    End Function

    ''' <summary>
    ''' Searches for Supplier Stock Items
    ''' </summary>
    ''' <param name="suppliersStockItemsFetchDTO">The fetch DTO defining the search</param>
    ''' <returns>List of DTOs containing each stock item information for Supplier</returns>
    Friend Function GetSupplierStockItems(ByVal suppliersStockItemsFetchDTO As List(Of SupplierStockItemsFetchDTO)) As List(Of SupplierPriceListDTO) Implements ISupplierPriceListSDAO.GetSupplierStockItems
        ' A Nothing list throws, and an empty list gives an empty result. A failure on any one
        ' element aborts the whole batch, and results keep the input order.
        If (suppliersStockItemsFetchDTO Is Nothing) Then
            Throw New ArgumentNullException("suppliersStockItemsFetchDTO")
        End If
        Dim suppliersStockItemsDTO As List(Of SupplierPriceListDTO)
        suppliersStockItemsDTO = suppliersStockItemsFetchDTO.Select(Function(s) GetSupplierStockItem(s)).ToList
        Return suppliersStockItemsDTO
    End Function

    ''' <summary>
    ''' Find a LeadTimeUnit from a string name
    ''' </summary>
    ''' <param name="leadTimeUnit">the name of the LeadTimeUnit</param>
    ''' <returns>the found LeadTimeUnit instance, or null if nothing found</returns>
    Friend Function FindLeadTimeUnit(ByVal leadTimeUnit As String) As Object Implements ISupplierPriceListSDAO.FindLeadTimeUnit
        Dim foundLeadTimeUnit As TimeUnitEnum

        ' Nothing or blank input returns Nothing instead of throwing.
        If (String.IsNullOrWhiteSpace(leadTimeUnit)) Then
            Return Nothing
        End If

        ' The match ignores case and is made after the constant is prepended. The result comes
        ' back as a boxed TimeUnitEnum typed as Object, so callers must cast it.
        If Not [Enum].TryParse(Of TimeUnitEnum)(LeadTimeUnitReplacement + leadTimeUnit, True, foundLeadTimeUnit) Then
            Return Nothing
        End If
        Return foundLeadTimeUnit
    End Function

    ''' <summary>
    ''' Searches for Supplier Stock Item
    ''' </summary>
    ''' <param name="supplierStockItemsFetchDTO">The fetch DTO defining the search</param>
    ''' <returns>DTO containing the stock items information for Supplier</returns>
    Friend Function GetSupplierStockItem(ByVal supplierStockItemsFetchDTO As SupplierStockItemsFetchDTO) As SupplierPriceListDTO Implements ISupplierPriceListSDAO.GetSupplierStockItem
        ' A missing request or a blank reference throws before any query runs.
        If (supplierStockItemsFetchDTO Is Nothing OrElse String.IsNullOrWhiteSpace(supplierStockItemsFetchDTO.AccountReference)) Then
            Throw New Exception("Account reference required.")
        End If

        Dim supplier As Supplier = FindSupplier(supplierStockItemsFetchDTO.AccountReference)
        If (supplier Is Nothing) Then
            Throw New Exception(String.Format("Invalid account reference : {0}", supplierStockItemsFetchDTO.AccountReference))
        End If

        Dim supplierDTO As SupplierPriceListDTO
        supplierDTO = New SupplierPriceListDTO
        supplierDTO.AccountReference = supplier.Reference
        supplierDTO.ShortName = supplier.ShortName
        supplierDTO.Name = supplier.Name
        ' The request's SourceId is echoed back so the caller can pair each response with its
        ' request.
        supplierDTO.SourceID = supplierStockItemsFetchDTO.SourceId

        ' FindStockItemSupplier resolves the supplier again from the same reference.
        For Each stockItemSupplier As StockItemSupplier In Me.FindStockItemSupplier(supplierStockItemsFetchDTO.AccountReference)
            Dim itemSupplierCode As String = stockItemSupplier.Item.Code
            Dim supplierStockCode As String = stockItemSupplier.SupplierStockCode
            ' A requested entry matches if its StockCode is blank, which acts as a wildcard, or
            ' equals either the item code or the supplier's own stock code. For example, with
            ' requested codes {A1}, a link for item A1 is kept, while a link for item B2 with
            ' supplier code X9 is dropped.
            Dim filteredStockCodes = supplierStockItemsFetchDTO.StockOrSupplierStockCodes.AsParallel.AsOrdered.Where(Function(x As StockItemFetchDTO) String.IsNullOrWhiteSpace(x.StockCode) OrElse x.StockCode = itemSupplierCode OrElse x.StockCode = supplierStockCode)
            ' A link is included when some entry matched or when no codes were requested, and an
            ' empty code list returns every linked item.
            If filteredStockCodes.Count > 0 OrElse supplierStockItemsFetchDTO.StockOrSupplierStockCodes.Count = 0 Then
                Dim stockItemSupplierDTO As StockItemSupplierDTO = CreateStockItemSupplierDTO(stockItemSupplier)
                ' AsOrdered makes element 0 the earliest matching entry in request order, so that
                ' entry's SourceId wins. When nothing was requested, the item's SourceID stays
                ' unset.
                If (filteredStockCodes.Count > 0) Then
                    stockItemSupplierDTO.SourceID = filteredStockCodes(0).SourceId
                End If
                supplierDTO.StockItemSupplierList.Add(stockItemSupplierDTO)
            End If
        Next

        Return supplierDTO
    End Function

    ''' <summary>
    ''' A Nothing link yields Nothing.
    ''' </summary>
    Private Function CreateStockItemSupplierDTO(ByVal stockItemSupplier As StockItemSupplier) As StockItemSupplierDTO
        If (stockItemSupplier Is Nothing) Then
            Return Nothing
        End If

        Dim stockItemSupplierDTO As StockItemSupplierDTO

        stockItemSupplierDTO = New StockItemSupplierDTO
        stockItemSupplierDTO.Supplier = stockItemSupplier.Supplier.Reference
        stockItemSupplierDTO.StockItemCode = stockItemSupplier.Item.Code
        stockItemSupplierDTO.StockName = stockItemSupplier.Item.Name
        stockItemSupplierDTO.SupplierStockCode = stockItemSupplier.SupplierStockCode
        stockItemSupplierDTO.UsualOrderQuantity = stockItemSupplier.UsualOrderQuantity
        stockItemSupplierDTO.MinimumOrderQuantity = stockItemSupplier.MinimumOrderQuantity
        stockItemSupplierDTO.LeadTime = stockItemSupplier.LeadTime
        ' The stored enum value is written as its name without the constant, which
        ' FindLeadTimeUnit accepts back.
        stockItemSupplierDTO.LeadTimeUnit = [Enum].GetName(GetType(TimeUnitEnum), stockItemSupplier.LeadTimeUnit).Replace(LeadTimeUnitReplacement, String.Empty)
        stockItemSupplierDTO.LandedCostsPercentage = stockItemSupplier.LandedCostsPercentage
        stockItemSupplierDTO.LandedCostsValue = stockItemSupplier.LandedCostsValue
        stockItemSupplierDTO.OrderHistory.LastOrderPrice = stockItemSupplier.LastBuyingPrice
        stockItemSupplierDTO.OrderHistory.QuantityYearToDate = stockItemSupplier.OrderQuantityYTD
        stockItemSupplierDTO.OrderHistory.ValueYearToDate = stockItemSupplier.OrderValueYTD
        stockItemSupplierDTO.OrderHistory.LastOrderDate = stockItemSupplier.DateLastOrder
        stockItemSupplierDTO.OrderHistory.LastOrderQuantity = stockItemSupplier.LastOrderQuantity
        stockItemSupplierDTO.OrderHistory.CurrentlyOnOrder = stockItemSupplier.QuantityOnOrder
        ' Pricing sources other than these two leave PriceSource unset.
        If stockItemSupplier.PricingSource = PricingSourceEnum.LastBuyingPrice Then
            stockItemSupplierDTO.PriceSource = "Last Buying Price"
        ElseIf stockItemSupplier.PricingSource = PricingSourceEnum.ListPrice Then
            stockItemSupplierDTO.PriceSource = "List Price"
        End If
        stockItemSupplierDTO.ListPrice = stockItemSupplier.ListPrice
        ' An unset expiry date becomes Nothing instead of Date.MinValue.
        stockItemSupplierDTO.ListPriceExpiryDate = GetDateValue(stockItemSupplier.ListPriceExpiryDate)

        Return stockItemSupplierDTO
    End Function

    Private Function GetDateValue(ByVal value As Date) As Date?
        ' Date.MinValue is treated as "no date", and every other value passes through unchanged.
        If value.Equals(Date.MinValue) Then
            Return Nothing
        End If

        Return value
    End Function
    ''' <summary>
    ''' Filters Stocks
    ''' </summary>
    ''' <returns>the filtered list of stocks.</returns>
    Friend Overridable Function FilterStocks() As StockItems
        ' The collection is returned with only a sort on Code set up; no Find runs here.
        Dim stockItems As New StockItems

        stockItems.Query.Sorts.Add(New Sort("Code", True))

        Return stockItems
    End Function
    ''' <summary>
    ''' Find Stock
    ''' </summary>
    ''' <param name="code">Code</param>
    ''' <returns>the found Stock instance, or null if nothing found</returns>
    Friend Function FindStock(ByVal code As String) As StockItem
        Dim accounts As New StockItems()
        ' The filter needs an exact Code match, and the first result is returned, or Nothing when
        ' the result is empty.
        accounts.Query.Filters.Add(New Sage.ObjectStore.Filter("Code", code))

        accounts.Find()

        If Not accounts.IsEmpty Then
            Return accounts.First
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Find Supplier
    ''' </summary>
    ''' <param name="accountReference">Account reference</param>
    ''' <returns>the found Supplier instance, or null if nothing found</returns>
    Friend Function FindSupplier(ByVal accountReference As String) As Supplier Implements ISupplierPriceListSDAO.FindSupplier
        Dim suppliers As Suppliers = SuppliersFactory.Factory.CreateNew()
        ' The first supplier whose Reference equals the given text is returned.
        suppliers.Query.Filters.Add(New Sage.ObjectStore.Filter("Reference", accountReference))
        suppliers.Find()

        Return suppliers.First
    End Function

    Friend Function FindStockItemSupplier(ByVal accountReference As String) As StockItemSuppliers
        Dim stockItemSuppliers As New StockItemSuppliers()
        ' SupplierDbKey is filtered against the Supplier object that FindSupplier returns for this
        ' reference.
        stockItemSuppliers.Query.Filters.Add(New Sage.ObjectStore.Filter("SupplierDbKey", FindSupplier(accountReference)))
        stockItemSuppliers.Find()
        Return stockItemSuppliers
    End Function
End Class
End Namespace
