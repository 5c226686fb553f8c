' Looks up a category's cross-reference record; Spring caches each result without expiry, keyed by
' category.
Imports Spring.Caching

Namespace Stock
    Public Interface ISTNLXRefDAO
        <CacheResult("NonExpiringCache", "'STNLXRefDTO.NLCategory=' + #nlCategory")>
        Function GetStnlxRefDTO(ByRef nlCategory As String) As STNLXRefDTO
    End Interface
End Namespace
