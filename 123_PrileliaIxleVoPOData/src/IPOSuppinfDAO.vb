' Covers supplier product information: look up by warehouse, product and supplier or by part
' number, check that a supplier exists, and insert or update, each reporting a Boolean.
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders

Public Interface IPOSuppInfDAO
    Function GetData(ByVal warehouse As String, ByVal product As String, ByVal supplier As String) As POSuppInfDTO
    Function GetDataPartNo(ByVal partno As String) As POSuppInfDTO
    Function Exist(ByVal supplier As String) As Boolean
    Function Insert(ByRef posuppinfo As POSuppInfDTO) As Boolean
    Function Update(ByRef posuppinfo As POSuppInfDTO) As Boolean
End Interface
