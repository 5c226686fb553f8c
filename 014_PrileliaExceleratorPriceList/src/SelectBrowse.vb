Imports Prilelia.IxleVo.Finance


Public Class SelectBrowse
    Inherits [Shared].BrowseCore.MultipleBrowseBase(Of Types.PriceList.ProductBrowseOptionDTO)

    Public Property SelectedValue As String
    ''' <summary>
    ''' Callers fill this before the browse loads. GetData hands it to the source as it is
    ''' rather than fetching options.
    ''' </summary>
    Public browseOptions As New List(Of Types.PriceList.ProductBrowseOptionDTO)

    Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of Types.PriceList.ProductBrowseOptionDTO)) As IList
        Return Nothing
    End Function
    Protected Overrides Sub ConfigureBrowse()
        Dim cols As New List(Of [Shared].Forms.ColumnDetails)()

        Dim uicf As New [Shared].Forms.ColumnFactory(Of Types.PriceList.ProductBrowseOptionDTO)()
        Dim branch = uicf.Create("BrowseOption", Function(x) x.BrowseOption)
        ' Only the option column is built, and no multi-selection flags are set here, unlike
        ' the other browses.
        branch.ColumnWidth = 50


        cols.Add(branch)

        BrowseForm.Title = "Select Browse"
    End Sub
    Protected Overrides Function GetData() As List(Of [Shared].Forms.IItemSource)
        Dim selectSource As New [Shared].Forms.ItemSource(Of Types.PriceList.ProductBrowseOptionDTO)
        selectSource.Items = browseOptions
        Return New List(Of [Shared].Forms.IItemSource)({selectSource})
    End Function

    Public Overrides Sub CopyResult(useIndex As Integer, resultSet As Types.PriceList.ProductBrowseOptionDTO)
        ' Each call overwrites this, so it holds the option from the latest call.
        SelectedValue = resultSet.BrowseOption
    End Sub
End Class
Public Class Download
    Inherits [Shared].BrowseCore.MultipleBrowseBase(Of Types.PriceList.PriceListBrowseDTO)

    Public Property FinanceBrowseAPI As Types.PriceList.IPriceListBrowseAPI
    ''' <summary>
    ''' Accumulates the price lists chosen in the browse for later download.
    ''' </summary>
    Public Property SelectedItems As New List(Of Types.PriceList.PriceListBrowseDTO)
    Protected Overrides Sub ConfigureBrowse()
        Dim cols As New List(Of [Shared].Forms.ColumnDetails)()
        Dim ucf As New [Shared].Forms.ColumnFactory(Of Types.PriceList.PriceListBrowseDTO)()
        Dim AccountCode = ucf.Create("ItemNo", Function(x) x.Code)
        AccountCode.ColumnWidth = 100
        cols.Add(AccountCode)
        cols.Add(ucf.Create("Description", Function(x) x.Description))
        cols.Add(ucf.Create("CurrencyCode", Function(x) x.CurrencyCode))

        IsMultiSelectionAllowed = True
        UseMultiSelection = True

        BrowseForm.Title = "Download"
    End Sub
    Public Overrides Sub CopyResult(useIndex As Integer, resultSet As Types.PriceList.PriceListBrowseDTO)
        SelectedItems.Add(resultSet)
    End Sub

    ''' <summary>
    ''' Passed to GetDataForBrowse, so set it before the browse loads.
    ''' </summary>
    Public Property BrowseMode As Types.PriceList.EnumPriceListMode
    Protected Overrides Function GetData() As List(Of [Shared].Forms.IItemSource)
        ' Clearing on each load keeps rows from an earlier browse out of the new selection,
        ' since CopyResult only appends.
        SelectedItems.Clear()
        Dim dataSource As New [Shared].Forms.ItemSource(Of Types.PriceList.PriceListBrowseDTO)

        dataSource.Items = FinanceBrowseAPI.GetDataForBrowse(BrowseMode).ToList

        Return New List(Of [Shared].Forms.IItemSource)({dataSource})
    End Function
    Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of Types.PriceList.PriceListBrowseDTO)) As IList
        Return Nothing
    End Function
End Class
