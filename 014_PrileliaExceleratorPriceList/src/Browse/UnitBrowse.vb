' Lets the user pick stock units from a list fetched through FinanceBrowseAPI and writes the
' chosen UnitCode into the current range. ConfigureBrowse defines three columns, GetData builds a
' new source on each load, and CopyResult copies only the code.
Imports Prilelia.IxleVo.Finance

Namespace Browse

    Public Class UnitBrowse
        Inherits UI.BrowseCore.MultipleBrowseBase(Of Global.Prilelia.IxleVo.Finance.Types.PriceList.STUnitDTO)

        Public Sub New(browseParams As Types.Browse.IBrowseExceleratorBaseParams)
            SpreadsheetIOAPI = browseParams.SpreadsheetIOAPI : RangeGroupStatusCache = browseParams.RangeGroupStatusCache : EventPublisher = browseParams.EventPublisher
        End Sub

        Public Property FinanceBrowseAPI As Global.Prilelia.IxleVo.Finance.Types.PriceList.IPriceListBrowseAPI

        Protected Overrides Sub ConfigureBrowse()
            Dim cols As New List(Of Types.Browse.ColumnDetails)()

            Dim ucf As New UI.BrowseCore.ColumnFactory(Of Global.Prilelia.IxleVo.Finance.Types.PriceList.STUnitDTO)()
            ' UnitCode is the first column and the only one given a fixed width of 100.
            Dim ucCustomerCode = ucf.Create("UnitCode", Function(x) x.UnitCode)
            ucCustomerCode.ColumnWidth = 100
            cols.Add(ucCustomerCode)
            cols.Add(ucf.Create("Description", Function(x) x.Description))
            cols.Add(ucf.Create("LongDescription", Function(x) x.LongDescription))


            IsMultiSelectionAllowed = True
            UseMultiSelection = True

            BrowseForm.Title = "Unit Browse"
        End Sub

        ''' <summary>
        ''' Only UnitCode is written; Description and LongDescription are shown in the browse but
        ''' never copied.
        ''' </summary>
        Public Overrides Sub CopyResult(useIndex As Integer, resultSet As Global.Prilelia.IxleVo.Finance.Types.PriceList.STUnitDTO)

            SpreadsheetIOAPI.PutValue(useIndex, CurrentRange, resultSet.UnitCode)

        End Sub

        Protected Overrides Function GetData() As List(Of Types.Interfaces.IItemSource)
            Dim unitSource As New Types.Browse.ItemSource(Of Global.Prilelia.IxleVo.Finance.Types.PriceList.STUnitDTO)
            ' FinanceBrowseAPI must be assigned before this runs, or the call throws a
            ' NullReferenceException.
            unitSource.Items = FinanceBrowseAPI.GetStockUnits.ToList
            Return New List(Of Types.Interfaces.IItemSource)({unitSource})

        End Function

        ''' <summary>
        ''' Returns Nothing for any value, as every FilterRecord in these browses does except the
        ''' sales-order service one in ProductBrowse.
        ''' </summary>
        Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of Global.Prilelia.IxleVo.Finance.Types.PriceList.STUnitDTO)) As IList
            Return Nothing
        End Function

    End Class
End Namespace
