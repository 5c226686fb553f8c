' Persists one batch record in the Stock data access layer.
Namespace Stock
    Public Interface ISTBatchDAO
        Sub Save(ByVal stBatchDTO As STBatchDTO)
    End Interface
End Namespace
