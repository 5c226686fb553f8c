Imports Prilelia.IxleVo.Finance

Namespace Browse

    ''' <summary>
    ''' Lists the sales or purchase price lists, as the range browsed is a sales or a purchase
    ''' block, and writes the chosen list's code.
    ''' </summary>
    Public Class PriceListBrowse
        Inherits UI.BrowseCore.MultipleBrowseBase(Of Global.Prilelia.IxleVo.Finance.Types.PriceList.PriceListBrowseDTO)

        ''' <summary>
        ''' The browse parameters are copied as in the customer browse. FinanceBrowseAPI is set
        ''' separately and must be in place before GetData runs.
        ''' </summary>
        Public Sub New(browseParams As Types.Browse.IBrowseExceleratorBaseParams)
            SpreadsheetIOAPI = browseParams.SpreadsheetIOAPI : RangeGroupStatusCache = browseParams.RangeGroupStatusCache : EventPublisher = browseParams.EventPublisher
        End Sub

        ''' <summary>
        ''' GetData calls GetDataForBrowse on this property, so it must be set first.
        ''' </summary>
        Public Property FinanceBrowseAPI As Global.Prilelia.IxleVo.Finance.Types.PriceList.IPriceListBrowseAPI

        Protected Overrides Sub ConfigureBrowse()
            Dim cols As New List(Of Types.Browse.ColumnDetails)()

            Dim ucf As New UI.BrowseCore.ColumnFactory(Of Global.Prilelia.IxleVo.Finance.Types.PriceList.PriceListBrowseDTO)()
            Dim code = ucf.Create("Price List", Function(x) x.Code)
            code.ColumnWidth = 100
            cols.Add(code)
            cols.Add(ucf.Create("Description", Function(x) x.Description))
            cols.Add(ucf.Create("Currency", Function(x) x.CurrencyCode))
            cols.Add(ucf.Create("Account", Function(x) x.Account))

            BrowseForm.Title = "Price List Browse"
        End Sub

        ''' <summary>
        ''' Only the price list code is written, into row useIndex of the range being browsed.
        ''' Description, currency and account are shown but not copied.
        ''' </summary>
        Public Overrides Sub CopyResult(useIndex As Integer, resultSet As Global.Prilelia.IxleVo.Finance.Types.PriceList.PriceListBrowseDTO)
            SpreadsheetIOAPI.PutValue(useIndex, CurrentRange, resultSet.Code)
        End Sub

        Protected Overrides Function GetData() As List(Of Types.Interfaces.IItemSource)
            ' The mode comes from the browsed range's name. A name containing "PriceListPOP" gives
            ' POP, and any other name gives SOP. For example, "PriceListPOP.Code" lists purchase
            ' price lists, while "PriceListSOP.Code" lists sales price lists. The check is
            ' case-sensitive, so "pricelistpop" would give SOP.
            Dim mode = If(CurrentRange.RangeName.Contains("PriceListPOP"), Global.Prilelia.IxleVo.Finance.Types.PriceList.EnumPriceListMode.POP, Global.Prilelia.IxleVo.Finance.Types.PriceList.EnumPriceListMode.SOP)
            Dim priceListSource As New Types.Browse.ItemSource(Of Global.Prilelia.IxleVo.Finance.Types.PriceList.PriceListBrowseDTO)
            ' The lists are fetched for the chosen mode on every load, so moving from a sales
            ' block to a purchase block brings up the matching price lists.
            priceListSource.Items = FinanceBrowseAPI.GetDataForBrowse(mode).ToList
            ' A single item source holds whichever mode's lists were fetched.
            Return New List(Of Types.Interfaces.IItemSource)({priceListSource})
        End Function

        Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of Global.Prilelia.IxleVo.Finance.Types.PriceList.PriceListBrowseDTO)) As IList
            Return Nothing
        End Function
    End Class
End Namespace
