' Holds two browses. SelectBrowse shows a caller-supplied list of options in one column and only
' records the picked option in SelectedValue, touching neither the spreadsheet nor the API.
' Download fetches price-list entries for BrowseMode through FinanceBrowseAPI and gathers every
' picked entry in SelectedItems for the caller to read. In both classes the public members must be
' set before data is loaded: browseOptions for SelectBrowse, and FinanceBrowseAPI and BrowseMode
' for Download.
Imports Prilelia.IxleVo.Finance


Public Class SelectBrowse
    Inherits UI.BrowseCore.MultipleBrowseBase(Of Global.Prilelia.IxleVo.Finance.Types.PriceList.ProductBrowseOptionDTO)

    Public Sub New(browseParams As Types.Browse.IBrowseExceleratorBaseParams)
        SpreadsheetIOAPI = browseParams.SpreadsheetIOAPI : RangeGroupStatusCache = browseParams.RangeGroupStatusCache : EventPublisher = browseParams.EventPublisher
    End Sub

    Public Property SelectedValue As String
    ''' <summary>
    ''' Filled by the caller; GetData assigns this list to the source as is and adds nothing, so an
    ''' empty list gives an empty browse.
    ''' </summary>
    Public browseOptions As New List(Of Global.Prilelia.IxleVo.Finance.Types.PriceList.ProductBrowseOptionDTO)

    Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of Global.Prilelia.IxleVo.Finance.Types.PriceList.ProductBrowseOptionDTO)) As IList
        Return Nothing
    End Function
    ''' <summary>
    ''' Unlike the other browses, this one sets neither multi-selection flag.
    ''' </summary>
    Protected Overrides Sub ConfigureBrowse()
        Dim cols As New List(Of Types.Browse.ColumnDetails)()

        Dim uicf As New UI.BrowseCore.ColumnFactory(Of Global.Prilelia.IxleVo.Finance.Types.PriceList.ProductBrowseOptionDTO)()
        Dim branch = uicf.Create("BrowseOption", Function(x) x.BrowseOption)
        branch.ColumnWidth = 50


        cols.Add(branch)

        BrowseForm.Title = "Select Browse"
    End Sub
    Protected Overrides Function GetData() As List(Of Types.Interfaces.IItemSource)
        Dim selectSource As New Types.Browse.ItemSource(Of Global.Prilelia.IxleVo.Finance.Types.PriceList.ProductBrowseOptionDTO)
        selectSource.Items = browseOptions
        Return New List(Of Types.Interfaces.IItemSource)({selectSource})
    End Function

    Public Overrides Sub CopyResult(useIndex As Integer, resultSet As Global.Prilelia.IxleVo.Finance.Types.PriceList.ProductBrowseOptionDTO)
        ' Each call overwrites SelectedValue, so it holds the last option copied.
        SelectedValue = resultSet.BrowseOption
    End Sub
End Class
Public Class Download
    Inherits UI.BrowseCore.MultipleBrowseBase(Of Global.Prilelia.IxleVo.Finance.Types.PriceList.PriceListBrowseDTO)

    Public Sub New(browseParams As Types.Browse.IBrowseExceleratorBaseParams)
        SpreadsheetIOAPI = browseParams.SpreadsheetIOAPI : RangeGroupStatusCache = browseParams.RangeGroupStatusCache : EventPublisher = browseParams.EventPublisher
    End Sub

    Public Property FinanceBrowseAPI As Global.Prilelia.IxleVo.Finance.Types.PriceList.IPriceListBrowseAPI
    ''' <summary>
    ''' Created once per instance and emptied by GetData, so it collects only the picks made after
    ''' the latest load.
    ''' </summary>
    Public Property SelectedItems As New List(Of Global.Prilelia.IxleVo.Finance.Types.PriceList.PriceListBrowseDTO)
    Protected Overrides Sub ConfigureBrowse()
        Dim cols As New List(Of Types.Browse.ColumnDetails)()
        Dim ucf As New UI.BrowseCore.ColumnFactory(Of Global.Prilelia.IxleVo.Finance.Types.PriceList.PriceListBrowseDTO)()
        Dim AccountCode = ucf.Create("ItemNo", Function(x) x.Code)
        AccountCode.ColumnWidth = 100
        cols.Add(AccountCode)
        cols.Add(ucf.Create("Description", Function(x) x.Description))
        cols.Add(ucf.Create("CurrencyCode", Function(x) x.CurrencyCode))

        IsMultiSelectionAllowed = True
        UseMultiSelection = True

        BrowseForm.Title = "Download"
    End Sub
    Public Overrides Sub CopyResult(useIndex As Integer, resultSet As Global.Prilelia.IxleVo.Finance.Types.PriceList.PriceListBrowseDTO)
        ' Appends to SelectedItems instead of writing to the sheet; useIndex is not used.
        SelectedItems.Add(resultSet)
    End Sub

    ''' <summary>
    ''' Passed to GetDataForBrowse on each load, so a change takes effect only at the next GetData.
    ''' </summary>
    Public Property BrowseMode As Global.Prilelia.IxleVo.Finance.Types.PriceList.EnumPriceListMode
    Protected Overrides Function GetData() As List(Of Types.Interfaces.IItemSource)
        ' Cleared first so that entries picked in an earlier browse on the same instance are not
        ' carried into this one.
        SelectedItems.Clear()
        Dim dataSource As New Types.Browse.ItemSource(Of Global.Prilelia.IxleVo.Finance.Types.PriceList.PriceListBrowseDTO)

        dataSource.Items = FinanceBrowseAPI.GetDataForBrowse(BrowseMode).ToList

        Return New List(Of Types.Interfaces.IItemSource)({dataSource})
    End Function
    Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of Global.Prilelia.IxleVo.Finance.Types.PriceList.PriceListBrowseDTO)) As IList
        Return Nothing
    End Function
End Class
