' Stock item picker for a stock transfer row. It reads the row's source and destination warehouse
' and bin cells from the spreadsheet, asks the stock transfers API for matching items, and writes
' the chosen item back into the row. ConfigureBrowse builds the columns, title, size and selection
' mode from which locations are filled in, GetData supplies the rows, and CopyResults writes a
' selection to the row at the given index. The spreadsheet reads use the browse's current Index,
' so the row must be set before ConfigureBrowse or GetData run.
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.Shared
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.Excelerator.Shared.Forms.ColumnDetails
Imports Prilelia.Excelerator.Shared.Interfaces
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Types
Imports System.Windows

Namespace Prilelia.Excelerator.Sage200.StockTransfers.Browses
Public Class StockItem
    Inherits SimpleBrowseBase(Of StockItemBrowseDTO)

    ''' <summary>
    ''' Property for the the IStockTransfersAPI dependency
    ''' </summary>
    ''' <remarks>This is instantiated by Unity but never by the Browse class</remarks>
    Public Property StockTransfersAPI As IStockTransfersAPI

    ''' <summary>
    ''' The form factory creating the forms
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly _formFactory As New BrowseFormFactory

    Protected Overrides ReadOnly Property SupportsV2FilterAnticipation As Boolean = True

    Protected Overrides Sub ConfigureBrowse()
        SetItemSource()

        ' The columns are cleared on every call because SetItemSource keeps an existing source, so
        ' without this a second configure would append the columns again.
        ItemSource.PropertiesToDisplay.Clear()

        Dim defaultWidth = 600
        Dim titleTxt = "All stock items"

        'Decide wether or not to show location free/allocated qty stock

        Dim hasFromBin = RangesHaveValue(
            Function(dto) dto.StockLocation.BinDTO.Bin,
            Function(dto) dto.StockLocation.Warehouse
        )

        ' This applies the same test to the destination: both its bin and warehouse cells must be
        ' non-blank, otherwise the transferred-to quantity columns are left out.
        Dim hasToBin = RangesHaveValue(
            Function(dto) dto.TransferredTo.BinDTO.Bin,
            Function(dto) dto.TransferredTo.Warehouse
        )

        ' Stock code keeps a pixel width while the name uses star sizing, so the name column takes
        ' the remaining grid width.
        AddCol("Stock Code", Function(dto) dto.StockCode, DataGridUnitType.Pixel)
        AddCol("Stock Item Name", Function(dto) dto.StockName, DataGridUnitType.Stars)

        If hasFromBin Then
            AddNumberCol("Location Free Stock", Function(dto) dto.FromFreeStock)
            AddNumberCol("Location Allocated", Function(dto) dto.FromAllocatedStock)

            ' The title only changes from "All stock items" when the source location is filled in.
            Dim warehouseName = SpreadsheetIOAPI.GetValue(Of StockTransferDTO)(Index, Function(dto) dto.StockLocation.BinDTO.Bin)
            Dim binName = SpreadsheetIOAPI.GetValue(Of StockTransferDTO)(Index, Function(dto) dto.StockLocation.Warehouse)
            titleTxt = $"Stock items in {binName} - {warehouseName}"
        End If

        If hasToBin Then
            AddNumberCol("Transferred To Free Stock", Function(dto) dto.ToFreeStock)
            AddNumberCol("Transferred To Allocated", Function(dto) dto.ToAllocatedStock)
        End If

        ' The width is raised from 600 to 1000 pixels only when both quantity pairs are shown,
        ' which gives six columns instead of four.
        If hasToBin Then
            If hasFromBin Then
                defaultWidth = 1000
            End If
        End If

        ' The lambda captures defaultWidth and titleTxt, which do not change after this point, so
        ' each form the factory builds gets the final width and title and a fixed height of 600.
        _formFactory.ChangeForm = Sub(form)
                                      form.OverrideWidth = defaultWidth
                                      form.OverrideHeight = 600
                                      form.Title = titleTxt
                                  End Sub

        BrowseFormFactory = _formFactory

        ' Multi-selection is allowed only when the sheet reports more than one row for the stock
        ' code column. With one or no rows the user picks a single item.
        If Me.SpreadsheetIOAPI.GetRowCount(Of StockTransferDTO)(Function(t) t.StockCode) > 1 Then
            IsMultiSelectionAllowed = True
        End If
    End Sub

    ''' <summary>
    ''' Returns True only if every given cell in the current row holds non-whitespace text, and
    ''' stops at the first blank one. Called with no expressions, it returns True.
    ''' </summary>
    Private Function RangesHaveValue(ParamArray exprs() As Linq.Expressions.Expression(Of Func(Of StockTransferDTO, Object))) As Boolean
        For Each expr As Linq.Expressions.Expression(Of Func(Of StockTransferDTO, Object)) In exprs
            If String.IsNullOrWhiteSpace(Me.SpreadsheetIOAPI.GetValue(Of StockTransferDTO)(Index, expr)) Then
                Return False
            End If
        Next

        Return True
    End Function

    Private Sub AddNumberCol(caption As String, expression As System.Linq.Expressions.Expression(Of Func(Of StockItemBrowseDTO, Object)))
        ' Quantity columns are fixed-width and right-aligned so the figures line up.
        AddCol(caption, expression, DataGridUnitType.Pixel, System.Windows.HorizontalAlignment.Right)
    End Sub

    Private Sub AddCol(caption As String, expression As System.Linq.Expressions.Expression(Of Func(Of StockItemBrowseDTO, Object)), Optional widthType As DataGridUnitType = DataGridUnitType.Pixel, Optional alignment As System.Nullable(Of System.Windows.HorizontalAlignment) = Nothing)
        Dim col = ColumnFactory.Create(caption, expression).SetColumnWidthType(widthType)
        ' Alignment is applied only when one is passed, so text columns keep the column's default.
        If alignment IsNot Nothing Then col.Alignment = ToFormsAlignment(alignment.Value)

        ItemSource.PropertiesToDisplay.Add(col)
    End Sub

    ''' <summary>
    ''' Converts the WPF alignment into the Windows Forms value the column expects. Right and Center
    ''' map across directly, and every other value, including Stretch, becomes Left.
    ''' </summary>
    Private Shared Function ToFormsAlignment(value As System.Windows.HorizontalAlignment) As System.Windows.Forms.HorizontalAlignment
        Select Case value
            Case System.Windows.HorizontalAlignment.Right
                Return System.Windows.Forms.HorizontalAlignment.Right
            Case System.Windows.HorizontalAlignment.Center
                Return System.Windows.Forms.HorizontalAlignment.Center
            Case Else
                Return System.Windows.Forms.HorizontalAlignment.Left
        End Select
    End Function

    ''' <summary>
    ''' Sets the ItemSource
    ''' </summary>
    Private Sub SetItemSource()
        ' The source is created only once, so later calls keep the same instance and its columns
        ' until they are cleared.
        If ItemSource Is Nothing Then ItemSource = New ItemSource(Of StockItemBrowseDTO)
    End Sub

    Private Sub PutOrClear(useIndex As Integer, expr As Linq.Expressions.Expression(Of Func(Of StockTransferDTO, Object)), value As Nullable(Of Double))
        '
        ' Put the value from the result set or clear the range for the dto field
        ' if the value is nothing. Putting a nothing value would clear the range anyway
        ' but this would end up reapplying datavalidation types (eg Decimal) to the empty
        ' cell.
        '
        If value Is Nothing Then
            SpreadsheetIOAPI.ClearRange(expr, useIndex)
            Return
        End If

        SpreadsheetIOAPI.PutValue(useIndex, expr, value)
    End Sub

    Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As StockItemBrowseDTO)
        SpreadsheetIOAPI.PutValue(Of StockTransferDTO)(useIndex, Function(dto) dto.StockCode, resultSet.StockCode)
        SpreadsheetIOAPI.PutValue(Of StockTransferDTO)(useIndex, Function(dto) dto.StockItemName, resultSet.StockName)
        ' The stock unit is not part of the browse result, so it is fetched by item id each time a
        ' row is copied.
        Dim stockUnit = StockTransfersAPI.GetStockUnit(resultSet.StockItemId)

        SpreadsheetIOAPI.PutValue(Of StockTransferDTO)(useIndex, Function(dto) dto.StockUnit, stockUnit)
        ' Each quantity is nullable, so a location without figures clears its cell rather than
        ' keeping a value written by an earlier pick.
        PutOrClear(useIndex, Function(dto) dto.StockLocation.BinDTO.Allocated, resultSet.FromAllocatedStock)
        PutOrClear(useIndex, Function(dto) dto.StockLocation.BinDTO.FreeStock, resultSet.FromFreeStock)
        PutOrClear(useIndex, Function(dto) dto.TransferredTo.BinDTO.Allocated, resultSet.ToAllocatedStock)
        PutOrClear(useIndex, Function(dto) dto.TransferredTo.BinDTO.FreeStock, resultSet.ToFreeStock)
    End Sub

    Protected Overrides Function PrimaryColumnValue(dto As StockItemBrowseDTO) As String
        Return dto.StockCode
    End Function

    Protected Overrides Function GetData() As IList(Of StockItemBrowseDTO)
        ' Passes the source warehouse, source bin, destination warehouse and destination bin, in
        ' that order, all read from the current row. Blank cells are passed exactly as read.
        Return StockTransfersAPI.GetStockItems(SpreadsheetIOAPI.GetValue(Of StockTransferDTO)(Index, Function(dto) dto.StockLocation.Warehouse), SpreadsheetIOAPI.GetValue(Of StockTransferDTO)(Index, Function(dto) dto.StockLocation.BinDTO.Bin), SpreadsheetIOAPI.GetValue(Of StockTransferDTO)(Index, Function(dto) dto.TransferredTo.Warehouse), SpreadsheetIOAPI.GetValue(Of StockTransferDTO)(Index, Function(dto) dto.TransferredTo.BinDTO.Bin))
    End Function

End Class
End Namespace
