' Offers one multi-selection browse over three lists: stock products, sales-order services and
' purchase-order services. Each list is fetched through FinanceBrowseAPI and held in its own
' ItemSource. ConfigureBrowse sets each source's columns and caption, and GetData refills all
' three sources from the API. The CopyResult overload that matches the picked item's type writes
' it into the spreadsheet: a product fills a code field and a description field, while either kind
' of service writes only its code into CurrentRange.
Imports Prilelia.IxleVo.Finance

Namespace Browse
    Public Class ProductBrowse
        Inherits UI.BrowseCore.MultipleBrowseBase(Of Global.Prilelia.IxleVo.Finance.Types.PriceList.StockDTO, Global.Prilelia.IxleVo.Finance.Types.PriceList.OPServiceDTO, Global.Prilelia.IxleVo.Finance.Types.PriceList.POServiceDTO)

        ''' <summary>
        ''' Copies the spreadsheet access, range-group status cache and event publisher from the
        ''' shared parameters into inherited properties; FinanceBrowseAPI is not among them and must
        ''' be assigned separately.
        ''' </summary>
        Public Sub New(browseParams As Types.Browse.IBrowseExceleratorBaseParams)
            SpreadsheetIOAPI = browseParams.SpreadsheetIOAPI : RangeGroupStatusCache = browseParams.RangeGroupStatusCache : EventPublisher = browseParams.EventPublisher
        End Sub

        Public Property FinanceBrowseAPI As Global.Prilelia.IxleVo.Finance.Types.PriceList.IPriceListBrowseAPI

        ''' <summary>
        ''' The three sources are created once per instance and kept across loads; GetData only
        ''' replaces their Items, so the columns and captions set in ConfigureBrowse stay in place.
        ''' </summary>
        Public ReadOnly Property ProductSource As New Types.Browse.ItemSource(Of Global.Prilelia.IxleVo.Finance.Types.PriceList.StockDTO)
        Public ReadOnly Property OPServiceSource As New Types.Browse.ItemSource(Of Global.Prilelia.IxleVo.Finance.Types.PriceList.OPServiceDTO)
        Public ReadOnly Property POServiceSource As New Types.Browse.ItemSource(Of Global.Prilelia.IxleVo.Finance.Types.PriceList.POServiceDTO)

        Protected Overrides Sub ConfigureBrowse()
            Dim productCols As New List(Of Types.Browse.ColumnDetails)
            Dim OPServicesCols As New List(Of Types.Browse.ColumnDetails)
            Dim POServicesCols As New List(Of Types.Browse.ColumnDetails)
            productCols.Add(New Types.Browse.ColumnDetails("Product", "Product"))
            productCols.Add(New Types.Browse.ColumnDetails("Alpha", "Alpha"))
            productCols.Add(New Types.Browse.ColumnDetails("Description", "Description"))
            productCols.Add(New Types.Browse.ColumnDetails("Unit", "Unit"))
            ProductSource.PropertiesToDisplay = productCols
            ProductSource.Caption = "Products"

            OPServicesCols.Add(New Types.Browse.ColumnDetails("Product", "Product"))
            OPServicesCols.Add(New Types.Browse.ColumnDetails("Description", "Description"))
            OPServicesCols.Add(New Types.Browse.ColumnDetails("Unit", "Unit"))
            OPServiceSource.PropertiesToDisplay = OPServicesCols
            OPServiceSource.Caption = "SO Services"

            POServicesCols.Add(New Types.Browse.ColumnDetails("Service", "Service"))
            POServicesCols.Add(New Types.Browse.ColumnDetails("Description", "Description"))
            POServicesCols.Add(New Types.Browse.ColumnDetails("Unit", "Unit"))
            POServiceSource.PropertiesToDisplay = POServicesCols
            POServiceSource.Caption = "PO Services"

            ' Allows and turns on multi-selection; SelectBrowse in this document is the only
            ' browse that sets neither flag.
            IsMultiSelectionAllowed = True
            UseMultiSelection = True

            BrowseForm.Title = "Products / Services Browse"
        End Sub

        ''' <summary>
        ''' Writes through property selectors on PriceListArrayMainDTO instead of CurrentRange, so a
        ''' picked product always goes to the ProductServiceCode and ProductDescription fields at
        ''' useIndex, regardless of CurrentRange.
        ''' </summary>
        Public Overrides Sub CopyResult(useIndex As Integer, resultSet As Global.Prilelia.IxleVo.Finance.Types.PriceList.StockDTO)

            SpreadsheetIOAPI.PutValue(useIndex, Function(x As Global.Prilelia.IxleVo.Finance.Types.PriceList.PriceListArrayMainDTO) x.ProductServiceCode, resultSet.Product)
            SpreadsheetIOAPI.PutValue(useIndex, Function(x As Global.Prilelia.IxleVo.Finance.Types.PriceList.PriceListArrayMainDTO) x.ProductDescription, resultSet.Description)
        End Sub

        ''' <summary>
        ''' A sales-order service writes only its Product code into CurrentRange; its Description is
        ''' not copied.
        ''' </summary>
        Public Overrides Sub CopyResult(useIndex As Integer, resultSet As Global.Prilelia.IxleVo.Finance.Types.PriceList.OPServiceDTO)

            SpreadsheetIOAPI.PutValue(useIndex, CurrentRange, resultSet.Product)
        End Sub

        ''' <summary>
        ''' Ignores value and returns the given list unchanged, cast to the non-generic IList, so
        ''' this source is never filtered.
        ''' </summary>
        Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of Global.Prilelia.IxleVo.Finance.Types.PriceList.OPServiceDTO)) As IList
            Return CType(checkValueInItems, IList)
        End Function

        Public Overrides Sub CopyResult(useIndex As Integer, resultSet As Global.Prilelia.IxleVo.Finance.Types.PriceList.POServiceDTO)

            ' Copies Service, the property shown as the first purchase-order column.
            SpreadsheetIOAPI.PutValue(useIndex, CurrentRange, resultSet.Service)
        End Sub

        Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of Global.Prilelia.IxleVo.Finance.Types.PriceList.POServiceDTO)) As IList
            Return Nothing
        End Function

        ''' <summary>
        ''' Calls the API three times on every load, so FinanceBrowseAPI must be assigned first or
        ''' the first call throws a NullReferenceException.
        ''' </summary>
        Protected Overrides Function GetData() As List(Of Types.Interfaces.IItemSource)
            ProductSource.Items = FinanceBrowseAPI.GetProducts.ToList
            OPServiceSource.Items = FinanceBrowseAPI.GetSalesOrderServices.ToList
            POServiceSource.Items = FinanceBrowseAPI.GetPurchaseOrderServices.ToList
            ' The sources are returned in the order products, sales-order services, purchase-order
            ' services.
            Return New List(Of Types.Interfaces.IItemSource)({ProductSource, OPServiceSource, POServiceSource})
        End Function
        Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of Global.Prilelia.IxleVo.Finance.Types.PriceList.StockDTO)) As IList
            Return Nothing
        End Function
    End Class
End Namespace
