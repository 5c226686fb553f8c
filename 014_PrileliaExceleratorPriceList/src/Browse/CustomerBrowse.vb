Imports Prilelia.IxleVo.Finance

Namespace Browse

    ''' <summary>
    ''' Lists the customers for the sales price list account and writes the chosen code and name.
    ''' </summary>
    Public Class CustomerBrowse
        Inherits UI.BrowseCore.MultipleBrowseBase(Of Global.Prilelia.IxleVo.Finance.Types.Account.AccountDownloadDTO)

        ''' <summary>
        ''' The browse parameters are copied onto the base's properties one by one, not passed to a
        ''' base constructor. FinanceBrowseAPI is not among them, so it has to be set separately
        ''' before the data loads.
        ''' </summary>
        Public Sub New(browseParams As Types.Browse.IBrowseExceleratorBaseParams)
            SpreadsheetIOAPI = browseParams.SpreadsheetIOAPI : RangeGroupStatusCache = browseParams.RangeGroupStatusCache : EventPublisher = browseParams.EventPublisher
        End Sub

        ''' <summary>
        ''' GetData reads this property, so it must be set before the browse fetches its rows.
        ''' </summary>
        Public Property FinanceBrowseAPI As Global.Prilelia.IxleVo.Finance.Types.PriceList.IPriceListBrowseAPI

        Protected Overrides Sub ConfigureBrowse()
            Dim cols As New List(Of Types.Browse.ColumnDetails)()

            Dim ucf As New UI.BrowseCore.ColumnFactory(Of Global.Prilelia.IxleVo.Finance.Types.Account.AccountDownloadDTO)()
            Dim customerCode = ucf.Create("Customer", Function(x) x.AccountCode)
            customerCode.ColumnWidth = 100
            cols.Add(customerCode)
            cols.Add(ucf.Create("Name", Function(x) x.Name))
            cols.Add(ucf.Create("Alpha", Function(x) x.Alpha))

            BrowseForm.Title = "Customer Browse"
        End Sub

        ''' <summary>
        ''' Both values go into the same row, useIndex. The code goes into the range being browsed.
        ''' The name goes into the range bound to PriceListSOP.AccountName, whatever range was
        ''' browsed, so one pick fills code and name together.
        ''' </summary>
        Public Overrides Sub CopyResult(useIndex As Integer, resultSet As Global.Prilelia.IxleVo.Finance.Types.Account.AccountDownloadDTO)
            SpreadsheetIOAPI.PutValue(useIndex, CurrentRange, resultSet.AccountCode)
            SpreadsheetIOAPI.PutValue(useIndex, Function(x As Global.Prilelia.IxleVo.Finance.Types.PriceList.PriceListArrayMainDTO) x.PriceListSOP.AccountName, resultSet.Name)
        End Sub

        Protected Overrides Function GetData() As List(Of Types.Interfaces.IItemSource)
            Dim customersSource As New Types.Browse.ItemSource(Of Global.Prilelia.IxleVo.Finance.Types.Account.AccountDownloadDTO)
            ' The whole customer list is fetched from the API each time the browse loads its data,
            ' and ToList materialises it into the item source.
            customersSource.Items = FinanceBrowseAPI.GetCustomers.ToList
            ' There is only one item source, so the browse shows a single list.
            Return New List(Of Types.Interfaces.IItemSource)({customersSource})
        End Function

        Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of Global.Prilelia.IxleVo.Finance.Types.Account.AccountDownloadDTO)) As IList
            Return Nothing
        End Function
    End Class
End Namespace
