''' <summary>
''' Yields the next receipt number, with the Spring.NET Transaction attribute placing the call
''' inside a transaction.
''' </summary>
Public Interface INextCBReceipts

    <Spring.Transaction.Interceptor.Transaction()>
    Function NextNumberInTransaction() As String
End Interface
