' Persists one history record in the Stock data access layer.
Namespace Stock
    Public Interface ISTHistoryDAO
        Sub Save(ByVal stHistoryDTO As STHistoryDTO)
    End Interface
End Namespace
