' Declares a cache split into company and process levels, whose lookups take a key and a getData
' function from string to object. Overloads add a cache name and a ByRef flag named for whether
' the cache was used. An async variant takes a forceRefresh switch, Reset takes either one level
' or no level, and two small interfaces expose a data access counter and a reset.
Namespace Interfaces
    Public Enum CacheLevel
        CompanyLevel
        ProcessLevel
    End Enum

    Public Interface ICacheManager
        Function GetCacheItem(cacheLevel As CacheLevel, key As String, getData As Func(Of String, Object)) As Object
        Function GetCacheItem(cacheLevel As CacheLevel, key As String, getData As Func(Of String, Object), Optional ByRef isCacheUsed As Boolean = False) As Object
        Function GetCacheItem(cacheLevel As CacheLevel, cacheName As String, key As String, getData As Func(Of String, Object), Optional ByRef isCacheUsed As Boolean = False) As Object

        Function GetCacheItemWithRefreshOptionAsync(cacheLevel As CacheLevel, cacheName As String, key As String, getData As Func(Of String, Task(Of Object)), ByVal forceRefresh As Boolean) As Task(Of Object)

        Sub Reset(cache As CacheLevel)
        Sub Reset()
    End Interface

    Public Interface ICacheDataAccessed
        Property DataAccessed As Integer
    End Interface

    Public Interface IReset
        Sub Reset()
    End Interface

End Namespace
