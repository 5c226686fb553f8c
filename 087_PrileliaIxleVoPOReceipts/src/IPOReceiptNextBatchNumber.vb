' Issues the next receipt batch number as a string, inside a Spring-managed transaction.
Imports Spring.Transaction.Interceptor

Public Interface IPOReceiptNextBatchNumber
    <Transaction()>
    Function NextNumberInTransaction() As String
End Interface
