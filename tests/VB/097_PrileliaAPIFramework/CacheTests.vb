Imports Prilelia.API.Framework.Cache
Imports Spring.Aop.Framework
Imports Spring.Caching
Imports Spring.Context.Support
Imports Xunit

Namespace APIFramework

    ''' <summary>
    ''' The proxy is cast to this interface. Calls reach the caching advice only through it, never
    ''' through RateDAO directly.
    ''' </summary>
    Public Interface IRateDAO
        Function GetRate(currency As String, period As String) As RateHolder
        Sub Add(currency As String)
    End Interface

    Public Class RateHolder
        Public Property Value As Double
    End Class

    ''' <summary>Marked as the IxleVo DAOs are.</summary>
    Public Class RateDAO
        Implements IRateDAO

        ''' <summary>
        ''' Counts only the calls that get past the cache to the DAO. A cache hit leaves it
        ''' unchanged.
        ''' </summary>
        Public Property Reads As Integer

        ''' <summary>
        ''' Results are stored in the object registered as "SageCompanyCache", keyed by the call's
        ''' parameters.
        ''' </summary>
        <CacheResultsByParameter("SageCompanyCache", True)>
        Public Function GetRate(currency As String, period As String) As RateHolder Implements IRateDAO.GetRate
            Reads += 1
            ' Each real read builds a new holder whose Value is the read count. A cached call
            ' therefore returns the same instance, and a fresh read returns a different one.
            Return New RateHolder() With {.Value = Reads}
        End Function

        ''' <summary>
        ''' Calling Add empties the named cache, so every later read goes back to the DAO.
        ''' </summary>
        <InvalidateCacheByType("SageCompanyCache")>
        Public Sub Add(currency As String) Implements IRateDAO.Add
        End Sub
    End Class

    Public Class CacheTests

        <Fact>
        Public Sub ReadsAreCachedByParameterUntilTheTypeIsInvalidated()
            Dim context As New GenericApplicationContext()
            Dim cache As New NonExpiringCache()
            ' The advice finds the cache by this name through the context set as its
            ' ObjectFactory. Registering it under another name breaks the lookup.
            context.ObjectFactory.RegisterSingleton("SageCompanyCache", cache)
            Dim dao As New RateDAO()
            Dim proxyFactory As New ProxyFactory(dao)
            proxyFactory.AddAdvice(New CacheByParameterAdvice() With {.ObjectFactory = context})
            Dim rates = DirectCast(proxyFactory.GetProxy(), IRateDAO)

            ' The first call reads, giving Reads = 1. The second has the same key and returns the
            ' cached holder.
            Assert.Same(rates.GetRate("EUR", "01"), rates.GetRate("EUR", "01"))
            ' ("EUR","01") is still cached. ("EUR","02") is a new key and reads, giving Reads = 2.
            Assert.NotSame(rates.GetRate("EUR", "01"), rates.GetRate("EUR", "02"))
            Assert.Equal(2, dao.Reads)

            ' Invalidation removes every entry, not just those for the currency passed.
            rates.Add("USD")
            Assert.Equal(0, cache.Count)
            rates.GetRate("EUR", "01")
            ' The key that was cached before Add is read again, giving Reads = 3.
            Assert.Equal(3, dao.Reads)
        End Sub

    End Class
End Namespace
