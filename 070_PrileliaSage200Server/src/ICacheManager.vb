' Declares a string-keyed cache lookup that also inherits IReset; callers pass a delegate taking a
' string to produce data, and a by-reference flag can report whether the cache answered.
Imports Sage.Accounting.SystemManager
Imports Sage.Accounting.Financials
Imports Prilelia.Sage200.Server.Types.Interfaces

Namespace Prilelia.Sage200.Server
    Public Interface ICacheManager
        Inherits IReset

        Function GetCacheItem(key As String, getData As Func(Of String, Object), Optional ByRef isCacheUsed As Boolean = False) As Object

        Function GetCacheItem(cacheName As String, key As String, getData As Func(Of String, Object), Optional ByRef isCacheUsed As Boolean = False) As Object

    End Interface
End Namespace
