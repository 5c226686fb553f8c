' Gives purchase order browse rows from a parameterless IList overload or from one taking supplier
' and status.
Imports System.Collections.Generic
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders
Public Interface IPOOrderHeaderBrowseDAO
    Function GetPurchaseOrders() As IList(Of POOrderBrowseDTO)
    Function GetPurchaseOrders(supplier As String, status As String) As List(Of POOrderBrowseDTO)
    Property Supplier() As String
    Property Status() As String
End Interface
