' Pairs a parameterless browse query with properties for the supplier, order, line-type and
' outstanding-only filters.
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders
Public Interface IPOOrderDetailBrowseDAO
    Function GetOpenOrdersAndDetailsBrowse() As List(Of POOrderBrowseDTO)
    Property LimitToOutstanding() As Boolean
    Property LimitToSupplier() As String
    Property LimitToPO() As String
    Property LineTypes() As String()

End Interface
