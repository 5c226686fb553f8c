''' <summary>
''' Exposes one query that returns audit transactions as a list of AuditDTO objects.
''' </summary>
Public Interface IAuditTransactionsDAO
    Function GetTransactions() As List(Of AuditDTO)
End Interface
