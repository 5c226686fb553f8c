' Lists the units a stock item can be sold in, keyed by the item code on the spreadsheet line
' being browsed. TDetail is the detail row type used to read that code.
Option Explicit On
Option Strict On

Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Excelerator.Sage200.Finance.BaseBrowses
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
Imports Prilelia.Sage200.Finance.Types

Namespace Prilelia.Excelerator.Sage200.Finance.Browses

    Public Class SellingUnitsBrowse(Of TDetail As OrderStandardItemDTO)

        Inherits BuyingSellingUnitsBaseBrowse
        Dim _orderAPI As IOrderAPI

        Public Sub New(orderAPI As IOrderAPI)
            _orderAPI = orderAPI
        End Sub

        Protected Overrides Function GetData() As IList(Of CodeAndNameDTO)

            ' Reads the Code member of the TDetail row at Index as a string. That SKU picks which
            ' item's units the order API returns.
            Dim sku As String = CStr(SpreadsheetIOAPI.GetValue(Of TDetail)(Index, Function(x) x.Code))
            Return _orderAPI.GetStockItemUnits(sku)

        End Function

    End Class

End Namespace
