Namespace Cache
    ''' <summary>
    ''' The method's result is kept in the named cache (an ICache object of the configuration) under
    ''' a key made of the method name and its argument values, led by the type name when asked, so a
    ''' later call with the same arguments returns the kept result. CacheByParameterAdvice applies it.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=False, Inherited:=True)>
    Public Class CacheResultsByParameterAttribute
        Inherits Attribute

        Public Sub New(ByVal cacheName As String, ByVal useTypeNameInCacheKey As Boolean)
            Me.CacheName = cacheName
            Me.UseTypeNameInCacheKey = useTypeNameInCacheKey
        End Sub

        Public ReadOnly Property CacheName As String
        Public ReadOnly Property UseTypeNameInCacheKey As Boolean
    End Class

    ''' <summary>
    ''' After the method has run, removes from the named cache every result that was kept for the
    ''' method's type (keys that lead with the type name).
    ''' </summary>
    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=False, Inherited:=True)>
    Public Class InvalidateCacheByTypeAttribute
        Inherits Attribute

        Public Sub New(ByVal cacheName As String)
            Me.CacheName = cacheName
        End Sub

        Public ReadOnly Property CacheName As String
    End Class
End Namespace
