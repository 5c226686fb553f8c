' Checks a supplier and invoice pair, answering with a String.
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders

Public Interface IPOInvhmDAO
    Function Exist(supplier As String, invoice As String) As String 
End Interface
