' Persists an audit record for a whole purchase order receipt batch.
Imports Prilelia.IxleVo.Distribution.Types.Receipts

Public Interface IAuditDAO
    Sub Save(ByVal poReceiptBatchDTO As POReceiptBatchDTO)
End Interface
