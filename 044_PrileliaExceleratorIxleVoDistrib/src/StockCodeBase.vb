' Defines browse pickers that let a user choose stock codes, stock GL categories, stock units,
' suppliers, VAT types or product groups from lists and put the chosen key into the spreadsheet.
' Each class follows the same `SimpleBrowseBase` pattern. `ConfigureBrowse` builds the column list
' through `AddColumns` and sets the caption on `ItemSource`. `GetData` loads the rows from
' `DistributionBrowseAPI`, which must be assigned before loading. `FilterRecord` narrows the rows
' by a substring of one key field. The concrete classes override `CopyResults` to write the picked
' key into a cell, while the two `MustInherit` bases define no `CopyResults` here.
Imports Prilelia.DTO
Imports Prilelia.Excelerator.Shared
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.DTO
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.Excelerator.Shared.BrowseCore

''' <summary>
''' Abstract browse over stock codes whose caption comes from `CaptionName` rather than a fixed
''' string; it also ends up allowing multi-selection, unlike its siblings that stay single-select.
''' </summary>
Public MustInherit Class StockCodeBase
    Inherits SimpleBrowseBase(Of StockCodeBrowseDTO)
    ''' <summary>
    ''' This property has no `Base.Dependency` attribute, unlike the other classes here, and
    ''' `GetData` dereferences it directly, so it must be assigned before data is loaded.
    ''' </summary>
    Public Property DistributionBrowseAPI As IDistributionBrowseAPI

    Public Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
        ' This single-select setting lasts only until `ConfigureBrowse` runs, which switches
        ' multi-selection on.
        IsMultiSelectionAllowed = False
    End Sub
    ''' <summary>
    ''' Read once inside `ConfigureBrowse`, so it must be set before configuration; changing it
    ''' afterwards leaves `ItemSource.Caption` as it was unless `ConfigureBrowse` runs again.
    ''' </summary>
    Public Property CaptionName As String

    ''' <summary>
    ''' Appends to the caller's list without clearing it, and the order of the `Add` calls fixes the
    ''' left-to-right column order. The first argument is the header text and the lambda picks the
    ''' DTO value shown in that column.
    ''' </summary>
    Protected Sub AddColumns(propertyList As List(Of ColumnDetails))
        Dim columnFactory As New ColumnFactory(Of StockCodeBrowseDTO)

        propertyList.Add(columnFactory.Create("StockCode", Function(x) x.StockCode))
        propertyList.Add(columnFactory.Create("Alpha Code", Function(x) x.AlphaCode))
        propertyList.Add(columnFactory.Create("Description", Function(x) x.Description))
        propertyList.Add(columnFactory.Create("Bin Number", Function(x) x.BinNumber))
        propertyList.Add(columnFactory.Create("Group A", Function(x) x.GroupA))
        propertyList.Add(columnFactory.Create("Group B", Function(x) x.GroupB))
        propertyList.Add(columnFactory.Create("Group C", Function(x) x.GroupC))
        propertyList.Add(columnFactory.Create("Unit", Function(x) x.Unit))


    End Sub

    Protected Overrides Sub ConfigureBrowse()
        Dim lstPropertiesToDisplay As New List(Of ColumnDetails)
        AddColumns(lstPropertiesToDisplay)
        ItemSource.PropertiesToDisplay = lstPropertiesToDisplay
        ' Both flags are set together, overriding the constructor's `False` so that configured
        ' stock code browses accept several selections.
        IsMultiSelectionAllowed = True
        UseMultiSelection = True
        ' Copies whatever `CaptionName` holds now; if it was never set, the caption is `Nothing`.
        ItemSource.Caption = CaptionName

    End Sub

    ''' <summary>
    ''' Keeps items whose `StockCode` contains the trimmed search text, using the ordinal,
    ''' case-sensitive `String.Contains`. For example, " AB1 " becomes "AB1", which matches "XAB12"
    ''' but not "ab12". Blank or all-space input trims to "", which every code contains, so the full
    ''' list comes back. A `Nothing` `StockCode` on any item throws.
    ''' </summary>
    Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of StockCodeBrowseDTO)) As IList
        Return checkValueInItems.Where(Function(a) a.StockCode.Contains(value.Trim)).ToList
    End Function

    Protected Overrides Function GetData() As IList(Of StockCodeBrowseDTO)
        Return DistributionBrowseAPI.GetStockCodes
    End Function
End Class

''' <summary>
''' Single-select browse of stock GL categories that shows the category with its posting accounts
''' and returns only the category code.
''' </summary>
Public Class StockGLCategories
    Inherits SimpleBrowseBase(Of STnlrefDTO)
    <Base.Dependency>
    Public Property DistributionBrowseAPI As IDistributionBrowseAPI

    Public Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
        IsMultiSelectionAllowed = False
    End Sub

    Protected Sub AddColumns(propertyList As List(Of ColumnDetails))
        Dim columnFactory As New ColumnFactory(Of STnlrefDTO)

        ' The columns show each account a category maps to, but only `STGLCategory` is used by
        ' `FilterRecord` and `CopyResults`.
        propertyList.Add(columnFactory.Create("Stock GL Category", Function(x) x.STGLCategory))
        propertyList.Add(columnFactory.Create("Stock Balance Sheet Acc", Function(x) x.STBalanceSheetAcc))
        propertyList.Add(columnFactory.Create("Stock Issue Acc", Function(x) x.STIssueAcc))
        propertyList.Add(columnFactory.Create("Stock Goods Receipt Acc", Function(x) x.STGoodsRecAcc))
        propertyList.Add(columnFactory.Create("Stock Transfer Acc", Function(x) x.STTransferAcc))
        propertyList.Add(columnFactory.Create("Stock Product Receipt Acc", Function(x) x.STProdRecAcc))
        propertyList.Add(columnFactory.Create("Stock Write Off Acc", Function(x) x.STWriteOffAcc))
        propertyList.Add(columnFactory.Create("Stock Bad Goods Acc", Function(x) x.STBadGoodsAcc))
        propertyList.Add(columnFactory.Create("Finished Goods Acc", Function(x) x.FinishedGoodsAcc))
        propertyList.Add(columnFactory.Create("WO Issue Acc", Function(x) x.WOIssueAcc))


    End Sub

    Protected Overrides Sub ConfigureBrowse()
        Dim lstPropertiesToDisplay As New List(Of ColumnDetails)
        AddColumns(lstPropertiesToDisplay)
        ItemSource.PropertiesToDisplay = lstPropertiesToDisplay
        ItemSource.Caption = "Stock GL Categories"

    End Sub

    ''' <summary>
    ''' The `StockDTO.AnalysisXRef` selector names the target column, so the category code lands in
    ''' that column on row `lineIndex`, not necessarily in the cell the browse was opened from.
    ''' </summary>
    Protected Overrides Sub CopyResults(lineIndex As Integer, resultSet As STnlrefDTO)
        SpreadsheetIOAPI.PutValue(Of StockDTO)(lineIndex, Function(x) x.AnalysisXRef, resultSet.STGLCategory)
    End Sub

    Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of STnlrefDTO)) As IList
        ' Same trimmed, case-sensitive substring rule as the stock code filter, applied to the
        ' category code.
        Return checkValueInItems.Where(Function(a) a.STGLCategory.Contains(value.Trim)).ToList
    End Function

    Protected Overrides Function GetData() As IList(Of STnlrefDTO)
        Return DistributionBrowseAPI.GetStockGLCategories
    End Function
End Class

''' <summary>
''' Single-select browse of stock units that writes the chosen unit code into the stock row.
''' </summary>
Public Class StockUnits
    Inherits SimpleBrowseBase(Of STUnitDDTO)
    <Base.Dependency>
    Public Property DistributionBrowseAPI As IDistributionBrowseAPI

    Public Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
        IsMultiSelectionAllowed = False
    End Sub

    Protected Sub AddColumns(propertyList As List(Of ColumnDetails))
        Dim columnFactory As New ColumnFactory(Of STUnitDDTO)

        propertyList.Add(columnFactory.Create("Unit Code", Function(x) x.UnitCode))
        propertyList.Add(columnFactory.Create("Description", Function(x) x.Description))
        propertyList.Add(columnFactory.Create("LongDescription", Function(x) x.LongDescription))

    End Sub

    Protected Overrides Sub ConfigureBrowse()
        Dim lstPropertiesToDisplay As New List(Of ColumnDetails)
        AddColumns(lstPropertiesToDisplay)
        ItemSource.PropertiesToDisplay = lstPropertiesToDisplay
        ItemSource.Caption = "Stock Units"

    End Sub

    Protected Overrides Sub CopyResults(lineIndex As Integer, resultSet As STUnitDDTO)
        ' The target column is the one bound to `StockDTO.UnitCode`, which has the same name as
        ' the source field, so the selected unit code fills the unit column of row `lineIndex`.
        SpreadsheetIOAPI.PutValue(Of StockDTO)(lineIndex, Function(x) x.UnitCode, resultSet.UnitCode)
    End Sub

    Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of STUnitDDTO)) As IList
        ' An empty trimmed search returns every unit; otherwise matching is case-sensitive on
        ' `UnitCode` only, so text typed from a description finds nothing.
        Return checkValueInItems.Where(Function(a) a.UnitCode.Contains(value.Trim)).ToList
    End Function

    Protected Overrides Function GetData() As IList(Of STUnitDDTO)
        Return DistributionBrowseAPI.GetStockUnits
    End Function
End Class

''' <summary>
''' Supplier browse, set to allow multi-selection from construction, that writes account codes
''' wherever the browse was started.
''' </summary>
Public Class Suppliers
    Inherits SimpleBrowseBase(Of AccountDownloadDTO)
    <Base.Dependency>
    Public Property DistributionBrowseAPI As IDistributionBrowseAPI

    Public Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
        IsMultiSelectionAllowed = True
    End Sub

    Protected Sub AddColumns(propertyList As List(Of ColumnDetails))
        Dim columnFactory As New ColumnFactory(Of AccountDownloadDTO)

        propertyList.Add(columnFactory.Create("Supplier", Function(x) x.AccountCode))
        propertyList.Add(columnFactory.Create("Name", Function(x) x.Name))

    End Sub

    Protected Overrides Sub ConfigureBrowse()
        Dim lstPropertiesToDisplay As New List(Of ColumnDetails)
        AddColumns(lstPropertiesToDisplay)
        ItemSource.PropertiesToDisplay = lstPropertiesToDisplay
        ItemSource.Caption = "Suppliers"

    End Sub

    Protected Overrides Sub CopyResults(lineIndex As Integer, resultSet As AccountDownloadDTO)
        ' Unlike the other `CopyResults` overrides, this one writes through `CurrentRange` instead
        ' of a `StockDTO` property selector, so the supplier code follows the active range rather
        ' than a fixed stock column.
        SpreadsheetIOAPI.PutValue(lineIndex, CurrentRange, resultSet.AccountCode)
    End Sub

    Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of AccountDownloadDTO)) As IList
        ' Only `AccountCode` is searched, so typing part of a supplier name in the search text
        ' returns no rows.
        Return checkValueInItems.Where(Function(a) a.AccountCode.Contains(value.Trim)).ToList
    End Function

    Protected Overrides Function GetData() As IList(Of AccountDownloadDTO)
        Return DistributionBrowseAPI.GetSuppliers
    End Function
End Class

''' <summary>
''' Single-select browse of VAT type codes for the stock VAT column.
''' </summary>
Public Class VATTypes
    Inherits SimpleBrowseBase(Of CECenacodeDTO)
    <Base.Dependency>
    Public Property DistributionBrowseAPI As IDistributionBrowseAPI

    Public Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
        IsMultiSelectionAllowed = False
    End Sub
    Protected Sub AddColumns(propertyList As List(Of ColumnDetails))
        Dim columnFactory As New ColumnFactory(Of CECenacodeDTO)

        propertyList.Add(columnFactory.Create("Code", Function(x) x.Code))
        propertyList.Add(columnFactory.Create("Description", Function(x) x.Description))
    End Sub

    Protected Overrides Sub ConfigureBrowse()
        Dim lstPropertiesToDisplay As New List(Of ColumnDetails)
        AddColumns(lstPropertiesToDisplay)
        ItemSource.PropertiesToDisplay = lstPropertiesToDisplay
        ItemSource.Caption = "VAT Types"

    End Sub

    Protected Overrides Sub CopyResults(lineIndex As Integer, resultSet As CECenacodeDTO)
        ' The selected code goes to the column bound to `StockDTO.StockVatType` on row
        ' `lineIndex`.
        SpreadsheetIOAPI.PutValue(Of StockDTO)(lineIndex, Function(x) x.StockVatType, resultSet.Code)
    End Sub

    Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of CECenacodeDTO)) As IList
        ' An item whose `Code` is `Nothing` makes this filter throw, because `Contains` is called
        ' on each code.
        Return checkValueInItems.Where(Function(a) a.Code.Contains(value.Trim)).ToList
    End Function

    Protected Overrides Function GetData() As IList(Of CECenacodeDTO)
        Return DistributionBrowseAPI.GetVATTypes
    End Function
End Class
''' <summary>
''' Abstract single-select browse of product groups with a fixed caption; it defines no
''' `CopyResults` here, so where the chosen group is written is not set in this class.
''' </summary>
Public MustInherit Class ProductGroupsBase
    Inherits SimpleBrowseBase(Of StkpgDTO)
    <Base.Dependency>
    Public Property DistributionBrowseAPI As IDistributionBrowseAPI

    Public Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)

        IsMultiSelectionAllowed = False
    End Sub

    Protected Sub AddColumns(propertyList As List(Of ColumnDetails))
        Dim columnFactory As New ColumnFactory(Of StkpgDTO)

        propertyList.Add(columnFactory.Create("Product Group", Function(x) x.ProductGroup))
        propertyList.Add(columnFactory.Create("Description", Function(x) x.Description))

    End Sub

    Protected Overrides Sub ConfigureBrowse()
        Dim lstPropertiesToDisplay As New List(Of ColumnDetails)
        AddColumns(lstPropertiesToDisplay)
        ItemSource.PropertiesToDisplay = lstPropertiesToDisplay
        ItemSource.Caption = "Product Groups"

    End Sub

    Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of StkpgDTO)) As IList
        ' Matches on `ProductGroup` only, using the trimmed, case-sensitive substring test; for
        ' example, "FG" matches "FG01" and "XFG" but not "fg01".
        Return checkValueInItems.Where(Function(a) a.ProductGroup.Contains(value.Trim)).ToList
    End Function

    Protected Overrides Function GetData() As IList(Of StkpgDTO)
        Return DistributionBrowseAPI.GetProductGroups
    End Function
End Class
