' Lists the warehouses for the stock item on the current spreadsheet line and writes the chosen
' warehouse code back to the sheet. TDetail is the detail row type whose Code supplies the item,
' read through SpreadsheetIOAPI at Index.
Option Explicit On
Option Strict On

Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Excelerator.Sage200.Finance.Browses.Order
Imports Prilelia.Excelerator.Sage200.Shared.Classes.Session
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
Imports Prilelia.Sage200.Finance.Types

Namespace Prilelia.Excelerator.Sage200.Finance.Browses

    Public Class WarehousesBrowse(Of TDetail As OrderStandardItemDTO)

        Inherits WarhouseBaseBrowse
        Dim _orderAPI As IOrderAPI

        Public Sub New(ordAPI As IOrderAPI)
            _orderAPI = ordAPI
        End Sub

        Protected Overrides Function GetData() As IList(Of CodeAndNameDTO)

            Dim sku As String = CStr(SpreadsheetIOAPI.GetValue(Of TDetail)(Index, Function(x) x.Code))
            ' A blank code can come back as Nothing. It is replaced with an empty string, so
            ' GetWarehouses never receives a null SKU.
            If sku Is Nothing Then sku = String.Empty
            Return _orderAPI.GetWarehouses(sku)

        End Function

        ''' <summary>
        ''' Writes only the selected entry's Code, not its name, into CurrentRange on the given
        ''' line.
        ''' </summary>
        Protected Overrides Sub CopyResults(lineIndex As Integer, resultSet As CodeAndNameDTO)
            Me.SpreadsheetIOAPI.PutValue(lineIndex, CurrentRange, resultSet.Code)
        End Sub

    End Class

End Namespace
