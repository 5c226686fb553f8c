Imports Prilelia.IxleVo.Finance

Namespace Browse
    ''' <summary>
    ''' Offers three lists in one browse: stock products, sales order services and purchase order
    ''' services.
    ''' </summary>
    Public Class ProductBrowse
        Inherits [Shared].BrowseCore.MultipleBrowseBase(Of Types.PriceList.StockDTO, Types.PriceList.OPServiceDTO, Types.PriceList.POServiceDTO)

        Public Property FinanceBrowseAPI As Types.PriceList.IPriceListBrowseAPI

        ''' <summary>
        ''' These sources are created once per instance and reused. GetData only replaces their
        ''' Items, so captions and columns set in ConfigureBrowse carry over between loads.
        ''' </summary>
        Public ReadOnly Property ProductSource As New [Shared].Forms.ItemSource(Of Types.PriceList.StockDTO)
        Public ReadOnly Property OPServiceSource As New [Shared].Forms.ItemSource(Of Types.PriceList.OPServiceDTO)
        Public ReadOnly Property POServiceSource As New [Shared].Forms.ItemSource(Of Types.PriceList.POServiceDTO)

        Protected Overrides Sub ConfigureBrowse()
            Dim productCols As New List(Of [Shared].Forms.ColumnDetails)
            Dim OPServicesCols As New List(Of [Shared].Forms.ColumnDetails)
            Dim POServicesCols As New List(Of [Shared].Forms.ColumnDetails)
            productCols.Add(New [Shared].Forms.ColumnDetails("Product", "Product"))
            productCols.Add(New [Shared].Forms.ColumnDetails("Alpha", "Alpha"))
            productCols.Add(New [Shared].Forms.ColumnDetails("Description", "Description"))
            productCols.Add(New [Shared].Forms.ColumnDetails("Unit", "Unit"))
            ProductSource.PropertiesToDisplay = productCols
            ProductSource.Caption = "Products"

            OPServicesCols.Add(New [Shared].Forms.ColumnDetails("Product", "Product"))
            OPServicesCols.Add(New [Shared].Forms.ColumnDetails("Description", "Description"))
            OPServicesCols.Add(New [Shared].Forms.ColumnDetails("Unit", "Unit"))
            OPServiceSource.PropertiesToDisplay = OPServicesCols
            OPServiceSource.Caption = "SO Services"

            POServicesCols.Add(New [Shared].Forms.ColumnDetails("Service", "Service"))
            POServicesCols.Add(New [Shared].Forms.ColumnDetails("Description", "Description"))
            POServicesCols.Add(New [Shared].Forms.ColumnDetails("Unit", "Unit"))
            POServiceSource.PropertiesToDisplay = POServicesCols
            POServiceSource.Caption = "PO Services"

            IsMultiSelectionAllowed = True
            UseMultiSelection = True

            BrowseForm.Title = "Products / Services Browse"
        End Sub

        ''' <summary>
        ''' Stock rows fill two price list columns, code and description, chosen by selector. The
        ''' service overloads instead write only a code into CurrentRange.
        ''' </summary>
        Public Overrides Sub CopyResult(useIndex As Integer, resultSet As Types.PriceList.StockDTO)

            SpreadsheetIOAPI.PutValue(useIndex, Function(x As Types.PriceList.PriceListArrayMainDTO) x.ProductServiceCode, resultSet.Product)
            SpreadsheetIOAPI.PutValue(useIndex, Function(x As Types.PriceList.PriceListArrayMainDTO) x.ProductDescription, resultSet.Description)
        End Sub

        ''' <summary>
        ''' Sales order services write only their Product code, and no description is copied.
        ''' </summary>
        Public Overrides Sub CopyResult(useIndex As Integer, resultSet As Types.PriceList.OPServiceDTO)

            SpreadsheetIOAPI.PutValue(useIndex, CurrentRange, resultSet.Product)
        End Sub

        Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of Types.PriceList.OPServiceDTO)) As IList
            ' Hands back the candidate list unchanged, unlike the other overloads, which return
            ' Nothing.
            Return CType(checkValueInItems, IList)
        End Function

        Public Overrides Sub CopyResult(useIndex As Integer, resultSet As Types.PriceList.POServiceDTO)

            ' Purchase order services carry their code in Service, not Product.
            SpreadsheetIOAPI.PutValue(useIndex, CurrentRange, resultSet.Service)
        End Sub

        Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of Types.PriceList.POServiceDTO)) As IList
            Return Nothing
        End Function

        ''' <summary>
        ''' Three API calls run on every load, one per source. An exception from any of them leaves
        ''' GetData without a result.
        ''' </summary>
        Protected Overrides Function GetData() As List(Of [Shared].Forms.IItemSource)
            ProductSource.Items = FinanceBrowseAPI.GetProducts.ToList
            OPServiceSource.Items = FinanceBrowseAPI.GetSalesOrderServices.ToList
            POServiceSource.Items = FinanceBrowseAPI.GetPurchaseOrderServices.ToList
            Return New List(Of [Shared].Forms.IItemSource)({ProductSource, OPServiceSource, POServiceSource})
        End Function
        Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of Types.PriceList.StockDTO)) As IList
            Return Nothing
        End Function
    End Class
End Namespace
