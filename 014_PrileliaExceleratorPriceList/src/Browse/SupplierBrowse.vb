' Lets the user pick suppliers from a single list fetched through FinanceBrowseAPI and writes each
' pick into the spreadsheet. ConfigureBrowse builds three columns with ColumnFactory, and GetData
' builds a fresh source on each load. CopyResult writes the account code and name and remembers
' the code in selectedSupplier.
Imports Prilelia.IxleVo.Finance

Namespace Browse

    Public Class SupplierBrowse
        Inherits UI.BrowseCore.MultipleBrowseBase(Of Global.Prilelia.IxleVo.Finance.Types.Account.AccountDownloadDTO)

        Public Sub New(browseParams As Types.Browse.IBrowseExceleratorBaseParams)
            SpreadsheetIOAPI = browseParams.SpreadsheetIOAPI : RangeGroupStatusCache = browseParams.RangeGroupStatusCache : EventPublisher = browseParams.EventPublisher
        End Sub

        Public Property FinanceBrowseAPI As Global.Prilelia.IxleVo.Finance.Types.PriceList.IPriceListBrowseAPI

        Protected Overrides Sub ConfigureBrowse()
            Dim cols As New List(Of Types.Browse.ColumnDetails)()

            Dim ucf As New UI.BrowseCore.ColumnFactory(Of Global.Prilelia.IxleVo.Finance.Types.Account.AccountDownloadDTO)()
            Dim customerCode = ucf.Create("Supplier", Function(x) x.AccountCode)
            customerCode.ColumnWidth = 100
            cols.Add(customerCode)
            cols.Add(ucf.Create("Name", Function(x) x.Name))
            cols.Add(ucf.Create("Alpha", Function(x) x.Alpha))

            IsMultiSelectionAllowed = True
            UseMultiSelection = True

            BrowseForm.Title = "Supplier Browse"
        End Sub

        Public Overrides Sub CopyResult(useIndex As Integer, resultSet As Global.Prilelia.IxleVo.Finance.Types.Account.AccountDownloadDTO)

            SpreadsheetIOAPI.PutValue(useIndex, CurrentRange, resultSet.AccountCode)
            ' The name target is derived from the current range's name. For a range named
            ' "SupplierAccount" this gives "SupplierAccountName". Every occurrence of "Account" is
            ' replaced, and a name without "Account" is left unchanged, so in that case the name
            ' is written to the same range as the code.
            SpreadsheetIOAPI.PutValue(useIndex, CurrentRange.RangeName.Replace("Account", "AccountName"), resultSet.Name)

            selectedSupplier = resultSet.AccountCode
        End Sub
        ''' <summary>
        ''' Each CopyResult call overwrites this, so after several picks it holds the code from the
        ''' last one.
        ''' </summary>
        Public Property selectedSupplier As String
        Protected Overrides Function GetData() As List(Of Types.Interfaces.IItemSource)
            Dim suppliersSource As New Types.Browse.ItemSource(Of Global.Prilelia.IxleVo.Finance.Types.Account.AccountDownloadDTO)
            suppliersSource.Items = FinanceBrowseAPI.GetSuppliers.ToList

            Return New List(Of Types.Interfaces.IItemSource)({suppliersSource})
        End Function
        Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of Global.Prilelia.IxleVo.Finance.Types.Account.AccountDownloadDTO)) As IList
            Return Nothing
        End Function
    End Class
End Namespace
