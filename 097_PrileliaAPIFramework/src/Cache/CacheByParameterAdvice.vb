Imports AopAlliance.Intercept
Imports Spring.Aop.Support
Imports Spring.Caching
Imports Spring.Objects.Factory

Namespace Cache
    ''' <summary>
    ''' Applies CacheResultsByParameter and InvalidateCacheByType to the methods of advised objects
    ''' (for example the DAOs, through an auto-proxy creator of the configuration).
    ''' </summary>
    Public Class CacheByParameterAdvice
        Implements IMethodInterceptor, IObjectFactoryAware

        ''' <summary>
        ''' Set by the object factory through IObjectFactoryAware before the advice runs; GetCache
        ''' reads every cache from it by name, so Invoke cannot reach a cache until this is set.
        ''' </summary>
        Private _objectFactory As IObjectFactory

        Public WriteOnly Property ObjectFactory As IObjectFactory Implements IObjectFactoryAware.ObjectFactory
            Set(value As IObjectFactory)
                _objectFactory = value
            End Set
        End Property

        Public Function Invoke(ByVal invocation As IMethodInvocation) As Object Implements IMethodInterceptor.Invoke
            ' A method marked CacheResultsByParameter returns from this branch, so any
            ' InvalidateCacheByType on the same method is never applied.
            Dim cacheResult = Attributes(Of CacheResultsByParameterAttribute)(invocation).FirstOrDefault()
            If cacheResult IsNot Nothing Then
                Dim cache = GetCache(cacheResult.CacheName)
                ' Example: with UseTypeNameInCacheKey, target type CustomerDAO and the call
                ' Find(1, Nothing), the key is "CustomerDAO.Find(1,)"; a Nothing argument is
                ' written as an empty string, so Nothing and "" give the same key.
                Dim key As String = If(cacheResult.UseTypeNameInCacheKey, TypePrefix(invocation), "") &
                    invocation.Method.Name & "(" & String.Join(",", invocation.Arguments.Select(Function(a) If(a Is Nothing, "", a.ToString()))) & ")"
                Dim cached As Object = cache.Get(key)
                If cached IsNot Nothing Then Return cached
                Dim result As Object = invocation.Proceed()
                ' A Nothing result is not inserted, so a call that returns Nothing reaches the
                ' target again each time.
                If result IsNot Nothing Then cache.Insert(key, result)
                Return result
            End If

            Dim returnValue As Object = invocation.Proceed()
            For Each invalidate In Attributes(Of InvalidateCacheByTypeAttribute)(invocation)
                Dim cache = GetCache(invalidate.CacheName)
                Dim prefix As String = TypePrefix(invocation)
                ' Only keys that lead with this type's prefix are removed; results cached without
                ' UseTypeNameInCacheKey stay. The matching keys are gathered into a list before
                ' RemoveAll is called.
                cache.RemoveAll(cache.Keys.OfType(Of String)().Where(Function(k) k.StartsWith(prefix, StringComparison.Ordinal)).ToList())
            Next
            Return returnValue
        End Function

        Private Function GetCache(ByVal name As String) As ICache
            Return DirectCast(_objectFactory.GetObject(name), ICache)
        End Function

        Private Shared Function TypePrefix(ByVal invocation As IMethodInvocation) As String
            ' The short type name plus a dot; the dot keeps "Customer." from matching keys of
            ' "CustomerDAO.".
            Return invocation.TargetType.Name & "."
        End Function

        Private Shared Function Attributes(Of T As Attribute)(ByVal invocation As IMethodInvocation) As IEnumerable(Of T)
            ' OfType keeps only the found attributes of type T.
            Return AttributeLookup.Find(GetType(T), invocation.Method, invocation.TargetType, True).OfType(Of T)()
        End Function
    End Class
End Namespace
