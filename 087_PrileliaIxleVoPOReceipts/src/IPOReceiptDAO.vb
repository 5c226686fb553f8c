' Saves one purchase order receipt and returns an integer result from the save.
Imports Prilelia.IxleVo.Distribution.Types.Receipts

Public Interface IPOReceiptDAO
    Function Save(ByVal poReceiptDTO As POReceiptDTO) As Integer
End Interface
