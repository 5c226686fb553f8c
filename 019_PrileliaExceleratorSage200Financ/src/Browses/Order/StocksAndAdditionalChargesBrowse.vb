' Lets a spreadsheet user pick stock items and additional charges for order lines and writes the
' chosen records into rows of the sheet. StocksAndAdditionalChargesBrowse loads two lists through
' OrderAPI, one of stock and one of charges. It matches typed codes against both lists. When
' results are copied, it first fetches missing item descriptions and then writes each selected
' record to consecutive rows. AdditionalCharges is a single-list browse over the charges alone,
' built with the order API passed to its constructor, and both classes write the same seven
' order-line fields.
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Sage200.Finance.Server.Types.Stock
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Excelerator.SpreadsheetInterface.CellRangeFormatting
Imports System.Linq.Expressions


Namespace Prilelia.Excelerator.Sage200.Finance.Browses.Order
Public Class StocksAndAdditionalChargesBrowse(Of T As {OrderStandardItemDTO})
    Inherits MultipleBrowseBase(Of StockBrowseDTO)

    ''' <summary>
    ''' GetData and InternalCopyResults both call this API, so it has to be set before either runs.
    ''' </summary>
    Public Property OrderAPI As IOrderAPI

    ''' <summary>
    ''' Both sources hold StockBrowseDTO records, so one CopyResult mapping serves stock and charges
    ''' alike.
    ''' </summary>
    Protected _additionalChargesItemSource As New ItemSource(Of StockBrowseDTO)
    Protected _stockItemSource As New ItemSource(Of StockBrowseDTO)

    Protected _isConfigured As Boolean
    ''' <summary>
    ''' Configuration runs once per instance, because a second pass would add every column to
    ''' PropertiesToDisplay again.
    ''' </summary>
    Protected Overrides Sub ConfigureBrowse()
        If _isConfigured Then Exit Sub

        ' The base ItemSource starts empty; the lists shown come from the two sources filled in
        ' GetData.
        Me.ItemSource = New ItemSource(Of StockBrowseDTO)()
        With _additionalChargesItemSource
            .Caption = "Additional Charges"
            .PropertiesToDisplay.Add(New ColumnDetails("Stock Code", NameOf(StockBrowseDTO.Code)))
            .PropertiesToDisplay.Add(New ColumnDetails("Name", NameOf(StockBrowseDTO.Name)))
        End With
        ' Several rows may be chosen, and InternalCopyResults writes them to consecutive sheet
        ' rows.
        Me.IsMultiSelectionAllowed = True

        With _stockItemSource
            .Caption = "Stocks"
            .PropertiesToDisplay.Add(New ColumnDetails("Stock Code", NameOf(StockBrowseDTO.Code)))
            .PropertiesToDisplay.Add(New ColumnDetails("Name", NameOf(StockBrowseDTO.Name)))
            .PropertiesToDisplay.Add(New ColumnDetails("Default Warehouse", NameOf(StockBrowseDTO.DefaultWarehouse)))
            .PropertiesToDisplay.Add(New ColumnDetails("Unit", NameOf(StockBrowseDTO.Unit)))
            .PropertiesToDisplay.Add(New ColumnDetails("Total Free Stock", NameOf(StockBrowseDTO.FreeStock)))
        End With

        _isConfigured = True
    End Sub

    ''' <summary>
    ''' Searches stock first and then charges for codes containing the trimmed entered text, and
    ''' returns a match only when exactly one item in a list qualifies. For example, typing BOLT
    ''' against stock codes BOLT10 and BOLT20 gives two stock matches, so the charges list is tried;
    ''' if it has no single match either, Nothing is returned.
    ''' </summary>
    Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of StockBrowseDTO)) As IList
        'Check Stocks
        Dim foundItems = From s In DirectCast(_stockItemSource.Items, Collections.IEnumerable) Where s.Code.Contains(Me.EnteredValue.Trim())
        If foundItems.Count = 1 Then
            Return foundItems.ToList()
        End If
        'Check Additional Charge
        foundItems = From s In DirectCast(_additionalChargesItemSource.Items, Collections.IEnumerable) Where s.Code.Contains(Me.EnteredValue.Trim())
        If foundItems.Count = 1 Then
            Return foundItems.ToList()
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Writes one record into row useIndex, addressing each column by a lambda over the order-line
    ''' type T; the default tax code fills both TaxCode and TaxCodeShort.
    ''' </summary>
    Public Overrides Sub CopyResult(useIndex As Integer, resultSet As StockBrowseDTO)

        SpreadsheetIOAPI.PutValue(Of T)(useIndex, Function(x As T) x.Code, resultSet.Code)
        SpreadsheetIOAPI.PutValue(Of T)(useIndex, Function(x As T) x.Warehouse, resultSet.DefaultWarehouse)
        SpreadsheetIOAPI.PutValue(Of T)(useIndex, Function(x As T) x.ItemDescription, resultSet.StockItemDescription)
        SpreadsheetIOAPI.PutValue(Of T)(useIndex, Function(x As T) x.Name, resultSet.Name)
        SpreadsheetIOAPI.PutValue(Of T)(useIndex, Function(x As T) x.Unit, resultSet.Unit)
        SpreadsheetIOAPI.PutValue(Of T)(useIndex, Function(x As T) x.TaxCode, resultSet.DefaultTaxCode)
        SpreadsheetIOAPI.PutValue(Of T)(useIndex, Function(x As T) x.TaxCodeShort, resultSet.DefaultTaxCode)

    End Sub
    ''' <summary>
    ''' Sources are walked in list order and sources not marked IsOk are skipped. Row numbers carry
    ''' on across sources: with Index 5, two selected stocks and one selected charge land in rows 5,
    ''' 6 and 7.
    ''' </summary>
    Protected Overrides Sub InternalCopyResults()
        Dim currentIndex = Me.Index
        For Each item In Me.Itemsources
            If Not item.IsOk Then
                Continue For
            Else
                'Since we don't call Stock Browse for any other stocks lets manually get the description
                Dim stockItemCodes As IList = item.SelectedData

                Dim stockBrowseList As List(Of StockBrowseDTO) = stockItemCodes
                ' Descriptions are fetched only when no selected record has one yet; a single
                ' described record stops the lookup for all of them.
                If Not stockBrowseList.Any(Function(x) Not String.IsNullOrWhiteSpace(x.StockItemDescription)) Then
                    Dim stockItems = From stock In item.SelectedData Select DirectCast(stock, StockBrowseDTO)
                    Dim stockCodes = stockItems.Select(Function(stock) stock.Code).ToList
                    ' One call covers every selected code, and results are matched back by code
                    ' onto the selected DTOs that CopyResult then reads.
                    Dim returnedList = OrderAPI.GetStockItemDescription(stockCodes)
                    If (returnedList.Count > 0) Then
                        For Each stock As StockBrowseDTO In stockBrowseList
                            ' If several returned entries share a code, the last one's description
                            ' is kept.
                            For Each stockbrowse In returnedList.Where(Function(stockbrowse1) stockbrowse1.Code = stock.Code)
                                stock.StockItemDescription = stockbrowse.StockItemDescription
                            Next
                        Next
                    End If
                End If
            End If

            For Each dto As StockBrowseDTO In item.SelectedData
                CopyResult(currentIndex, dto)
                ' Raised after each row so listeners receive the row index together with the
                ' record just written.
                RaiseAfterCopyResultSet(currentIndex, dto)
                currentIndex += 1
            Next
        Next

    End Sub


    ''' <summary>
    ''' Stock comes before charges in the list, and every call reloads both lists from the order
    ''' API.
    ''' </summary>
    Protected Overrides Function GetData() As List(Of IItemSource)
        Return New List(Of IItemSource)({Me.GetStockItemSource(), Me.GetAdditionalChargesItemSource()})
    End Function

    Private Function GetAdditionalChargesItemSource() As IItemSource
        _additionalChargesItemSource.Items = OrderAPI.GetAdditionalCharges()
        Return _additionalChargesItemSource
    End Function

    Private Function GetStockItemSource() As IItemSource
        _stockItemSource.Items = OrderAPI.GetStocks()
        Return _stockItemSource
    End Function
End Class

''' <summary>
''' A single-list browse over additional charges that writes the selected charges into order-line
''' rows of type T.
''' </summary>
Public Class AdditionalCharges(Of T As {OrderStandardItemDTO})
    Inherits SimpleBrowseBase(Of StockBrowseDTO)

    Public _orderAPI As IOrderAPI

    Public Sub New(ordAPI As IOrderAPI)
        _orderAPI = ordAPI
    End Sub

    Protected Overrides Sub ConfigureBrowse()


        Dim cf As New ColumnFactory(Of StockBrowseDTO)
        With Me.ItemSource.PropertiesToDisplay
            .Add(New ColumnDetails("Stock Code", NameOf(StockBrowseDTO.Code)))
            .Add(New ColumnDetails("Name", NameOf(StockBrowseDTO.Name)))
        End With

        Me.IsMultiSelectionAllowed = True
        Me.ItemSource.Caption = "Additional Charges"
    End Sub

    Protected Overrides ReadOnly Property SupportsV2FilterAnticipation As Boolean = True

    ''' <summary>
    ''' Uses the same column mapping as StocksAndAdditionalChargesBrowse.CopyResult, so a charge
    ''' fills the same fields as a stock line.
    ''' </summary>
    Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As StockBrowseDTO)
        SpreadsheetIOAPI.PutValue(Of T)(useIndex, Function(x As T) x.Code, resultSet.Code)
        SpreadsheetIOAPI.PutValue(Of T)(useIndex, Function(x As T) x.Warehouse, resultSet.DefaultWarehouse)
        SpreadsheetIOAPI.PutValue(Of T)(useIndex, Function(x As T) x.ItemDescription, resultSet.StockItemDescription)
        SpreadsheetIOAPI.PutValue(Of T)(useIndex, Function(x As T) x.Name, resultSet.Name)
        SpreadsheetIOAPI.PutValue(Of T)(useIndex, Function(x As T) x.Unit, resultSet.Unit)
        SpreadsheetIOAPI.PutValue(Of T)(useIndex, Function(x As T) x.TaxCode, resultSet.DefaultTaxCode)
        SpreadsheetIOAPI.PutValue(Of T)(useIndex, Function(x As T) x.TaxCodeShort, resultSet.DefaultTaxCode)

    End Sub

    ''' <summary>
    ''' The charge code serves as the row's primary column value.
    ''' </summary>
    Protected Overrides Function PrimaryColumnValue(dto As StockBrowseDTO) As String
        Return dto.Code
    End Function


    Private Sub SetItemSource()

        If (Me.ItemSource Is Nothing) Then
            Me.ItemSource = New ItemSource(Of StockBrowseDTO)()
        End If

    End Sub


    ''' <summary>
    ''' Reloads the charges through the API given to the constructor each time data is requested.
    ''' </summary>
    Protected Overrides Function GetData() As IList(Of StockBrowseDTO)
        Return _orderAPI.GetAdditionalCharges()
    End Function

End Class
End Namespace
