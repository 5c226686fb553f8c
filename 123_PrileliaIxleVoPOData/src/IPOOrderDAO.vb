' Declares access to purchase order headers, with a settable PODetailDAO property that pairs each
' order DAO with a detail-line DAO. Orders can be saved, deleted and checked for existence. They
' can be read header-only or with chosen lines, using separate lock flags for header and details.
' They can also be listed as open orders with details, as orders for download, or as browse rows
' filtered by supplier and line types.
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders
Public Interface IPOOrderDAO
    Property PODetailDAO() As IPODetailDAO
    Sub Save(ByRef poOrderDTO As POOrderDTO)
    Sub DeleteForOrder(ByRef sPONumber As String)
    Function CheckIfExists(ByRef orderNumber As String) As Boolean
    Function ReadOrderHeader(ByRef poNumber As String, Optional ByRef bLock As Boolean = False) As POOrderDTO
    Function GetOrder(ByRef sPONumber As String, _
                      Optional ByVal lines() As Integer = Nothing, _
                      Optional ByRef bLockHeader As Boolean = False, _
                      Optional ByRef bLockDetails As Boolean = False) As POOrderDTO
    Function GetOpenOrdersAndDetails(ByVal limitToSupplier As String, ByVal lineTypes() As String) As List(Of POOrderDTO)
    Function GetOrderForDownload() As List(Of POOrderDTO)
    Function GetOrderForBrowse(ByVal supplier As String, ByVal lineTypes() As String) As List(Of POOrderBrowseDTO)
End Interface
