' Batch number source whose added method is marked to run within a transaction.
Imports Spring.Transaction.Interceptor
Imports Prilelia.IxleVo.Finance.Common

Public Interface INextSLInvoiceBatchNumber
    Inherits INextBatchNumber

    <Transaction()>
    Function NextNumberInTransaction() As String

End Interface
