Imports System.Reflection
Imports System.Runtime.CompilerServices
<HideModuleName()>
Public Module MethodExtensions

    ''' <summary>
    ''' Looks one level at a time (inherit False), starting on the method itself and then following
    ''' base definitions. Returns the first match, or Nothing.
    ''' </summary>
    <Extension()>
    Public Function GetCustomAttribute(ByVal method As MethodInfo, ByVal attributeType As Type) As Object
        Dim attributes As Object() = method.GetCustomAttributes(attributeType, False)

        If attributes.Length > 0 Then
            Return attributes(0)
        Else
            Dim previousMethod As MethodInfo = method
            Dim baseMethod As MethodInfo = method.GetBaseDefinition()

            ' At the root, GetBaseDefinition returns the same method, which ends the loop.
            Do While Not baseMethod.Equals(previousMethod)
                previousMethod = baseMethod
                attributes = baseMethod.GetCustomAttributes(attributeType, False)
                If attributes.Length > 0 Then
                    Return attributes(0)
                End If
                baseMethod = baseMethod.GetBaseDefinition()
            Loop

            Return Nothing
        End If

    End Function

End Module
