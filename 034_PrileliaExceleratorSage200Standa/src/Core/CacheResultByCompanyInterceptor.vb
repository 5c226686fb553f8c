' Caches method results per company through an around-interceptor. Invoke first checks whether the
' intercepted method carries the cache attribute. If it does, Invoke builds a text key and returns
' the provider's stored value, or runs the real method and stores its result. A method without
' that attribute but marked with ClearCompanyCacheAttribute empties the provider before it runs.
' ThisCompanyCacheProvider has to be set before any such call, while CacheKeyBuilder may be left
' Nothing.
Imports Prilelia.Sage200.Types.Attributes
Imports Prilelia.DTO.Base.Exceptions
Imports Prilelia.Excelerator.Interfaces
Imports AopAlliance.Intercept

Namespace Prilelia.Excelerator.Sage200.Standard.Core
Public Class CacheResultByCompanyInterceptor
    Inherits SpringAttributeInterceptor
    Implements IMethodInterceptor
    Property ThisCompanyCacheProvider As IThisCompanyCacheProvider
    Property CacheKeyBuilder As ICacheKeyBuilder

    Protected Overrides ReadOnly Property Attribute As System.Type
        Get
            Return GetType(Prilelia.DTO.Base.Attributes.CacheResultByCompanyAttribute)
        End Get
    End Property

    Public Function Invoke(ByVal invocation As AopAlliance.Intercept.IMethodInvocation) As Object Implements AopAlliance.Intercept.IMethodInterceptor.Invoke
        Dim result As Object = Nothing
        ' The attribute lookup uses the base class's Inherit setting, which is False unless
        ' overridden, so only attributes declared on the method itself count.
        If CheckForAttribute(invocation.Method) Then
            ' The key joins type name, method name, any builder part and each argument, written as
            ' "|", the length of its ToString, ":" and that text, or "|-" for Nothing. For example,
            ' "Proxy-GetItems", "A" and 1 give "Proxy-GetItems|1:A|1:1".
            Dim cachekey As String = invocation.TargetType.Name & "-" & invocation.Method.Name
            Dim existing As Object
            If Me.CacheKeyBuilder IsNot Nothing Then
                Dim keypart As String = Me.CacheKeyBuilder.Build(invocation)
                ' A blank or whitespace-only builder part is dropped, giving the same key as when
                ' no builder is set.
                If Not String.IsNullOrWhiteSpace(keypart) Then cachekey &= keypart
            End If

            If invocation.Arguments IsNot Nothing AndAlso invocation.Arguments.Count > 0 Then
                For i = 0 To invocation.Arguments.Count - 1
                    ' Nothing arguments add a marker of their own to the key.
                    If invocation.Arguments(i) Is Nothing Then
                        cachekey &= "|-"
                    Else
                        Dim argtext As String = If(invocation.Arguments(i).ToString(), String.Empty)
                        cachekey &= "|" & argtext.Length & ":" & argtext
                    End If
                Next
            End If

            ' A Nothing from GetIfExists is treated as a miss.
            existing = ThisCompanyCacheProvider.GetIfExists(cachekey)
            If existing Is Nothing Then
                result = invocation.Proceed()
                ' Nothing results are not stored, so a method that returns Nothing runs again on
                ' every call.
                If result IsNot Nothing Then
                    ThisCompanyCacheProvider.Add(cachekey, result)
                End If
            Else
                result = existing
            End If

        Else
            ' Checked without inheritance, so the clear marker must be on the method itself; the
            ' cache is emptied before the real method runs, even if that method then fails.
            If IsClearCacheAttributeDefined(invocation.Method) Then
                ThisCompanyCacheProvider.Clear()
            End If
            result = invocation.Proceed()
        End If
        Return result
    End Function

    Private Function IsClearCacheAttributeDefined(ByVal method As System.Reflection.MethodInfo) As Boolean
        Return method.IsDefined(GetType(ClearCompanyCacheAttribute), False)
    End Function
End Class

End Namespace
