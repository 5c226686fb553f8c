Imports AopAlliance.Intercept
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.Excelerator.Enterprise.Common.Core


''' <summary>
''' Around-advice for methods marked CacheResultByCompany. It returns a stored result from
''' ThisCompanyCacheProvider when there is one and otherwise runs the method. Unmarked methods
''' pass straight through.
''' </summary>
Public Class CacheResultByCompanyInterceptor
    Inherits SpringAttributeInterceptor
    Implements AopAlliance.Intercept.IMethodInterceptor

    Public Property ThisCompanyCacheProvider As IThisCompanyCacheProvider
    Public Property EnterpriseExceleratorDetailsProvider As IEnterpriseExceleratorDetailsProvider

    Public Function Invoke(invocation As IMethodInvocation) As Object Implements IMethodInterceptor.Invoke

        Dim result As Object = Nothing

        'check for our attribute

        If CheckForAttribute(invocation.Method) Then

            'get Object out of our company cache

            Dim key As String = invocation.TargetType.Name & "-" & invocation.Method.Name

            'add any arguments.
            If (invocation.Arguments IsNot Nothing) AndAlso (invocation.Arguments.Count > 0) Then
                ' Each argument adds "|", the length of its text, ":" and the text, or "|-" for
                ' Nothing. Type Foo, method Get and arguments 1 and 23 give "Foo-Get|1:1|2:23".
                For i = 0 To invocation.Arguments.Count - 1
                    If invocation.Arguments(i) Is Nothing Then
                        key &= "|-"
                    Else
                        Dim argtext As String = If(invocation.Arguments(i).ToString, String.Empty)
                        key &= "|" & argtext.Length & ":" & argtext
                    End If
                Next
            End If

            Dim returnObj As Object = ThisCompanyCacheProvider.GetIfExists(key)

            'if it isn't in the cache, run the method on the underlying object
            If returnObj Is Nothing Then

                'run the method on the underlying object
                result = invocation.Proceed()


                'add the results to the cache
                If result IsNot Nothing Then
                    ' Nothing results are never stored, so a method that returns Nothing runs
                    ' again on every call.
                    ThisCompanyCacheProvider.Add(key, result)
                End If
            Else
                result = returnObj
            End If

        Else
            result = invocation.Proceed()
        End If

        Return result
    End Function

    Protected Overrides ReadOnly Property Attribute As Type
        Get
            Return GetType(CacheResultByCompanyAttribute)
        End Get
    End Property

End Class
