' Persists an audit detail record for a single purchase order receipt.
Imports Prilelia.IxleVo.Distribution.Types.Receipts

Public Interface IAuditDetailDAO
    Sub Save(ByVal poReceiptDTO As POReceiptDTO)
End Interface
