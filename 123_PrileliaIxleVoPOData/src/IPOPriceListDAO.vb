' Covers supplier price lists: fetch a product's entry by supplier, list and product, test whether
' a list exists, and insert an entry.
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders

Public Interface IPOPriceListDAO
    Function GetData(ByVal supplier As String, ByVal priceList As String, ByVal product As String) As Distribution.Types.PurchaseOrders.POPriceListDTO
    Function ListExists(ByVal supplier As String, ByVal priceList As String) As Boolean
    Function Insert(ByVal popricelist As POPriceListDTO) As Boolean
End Interface
