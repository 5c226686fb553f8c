' Returns a product group's delivery quantity tolerance string, cached by Spring without expiry
' per group.
Imports Spring.Caching

Namespace Stock
    Public Interface ISTProductGroupDAO
        <CacheResult("NonExpiringCache", "#productGroup")>
        Function GetDeliveryQtyTolerance(ByVal productGroup As String) As String
    End Interface
End Namespace
