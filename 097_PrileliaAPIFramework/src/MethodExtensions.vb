' Finds an attribute on a method or, failing that, on the nearest method it overrides further up
' the class chain, and returns the first match or Nothing. GetParentDefinition moves one override
' level up each time it is called. When no ancestor declares an override, it returns the root
' definition. That repeated value is what ends the loop in GetCustomAttribute.
Imports System.Reflection
Imports System.Runtime.CompilerServices
<HideModuleName()>
Public Module MethodExtensions

    <Extension()>
    Public Function GetCustomAttribute(ByVal method As MethodInfo, ByVal attributeType As Type) As Object
        ' Inheritance is turned off so that each level is checked on its own and the walk below
        ' decides the lookup order.
        Dim attributes As Object() = method.GetCustomAttributes(attributeType, False)

        If attributes.Length > 0 Then
            Return attributes(0)
        Else
            Dim previousMethod As MethodInfo = method
            ' Example: C.M overrides B.M, which overrides A.M. The walk checks C.M, then B.M, then
            ' A.M. On A.M, GetParentDefinition returns A.M itself and the loop stops. For a method
            ' that is not virtual, the root is the method itself, so the loop never runs.
            Dim baseMethod As MethodInfo = GetParentDefinition(method)

            ' At the root, GetParentDefinition returns the same method, which ends the loop.
            Do While Not baseMethod.Equals(previousMethod)
                previousMethod = baseMethod
                attributes = baseMethod.GetCustomAttributes(attributeType, False)
                If attributes.Length > 0 Then
                    Return attributes(0)
                End If
                baseMethod = GetParentDefinition(baseMethod)
            Loop

            Return Nothing
        End If

    End Function

    Private Function GetParentDefinition(ByVal method As MethodInfo) As MethodInfo
        Dim root As MethodInfo = method.GetBaseDefinition()
        ' The search starts above the declaring type, so the method itself is never returned as
        ' its own parent.
        Dim baseType As Type = method.DeclaringType.BaseType
        Do While baseType IsNot Nothing
            ' DeclaredOnly limits each step to methods the type declares itself. A type that does
            ' not override is skipped and the search carries on to its base.
            For Each candidate As MethodInfo In baseType.GetMethods(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
                ' Matching on the shared base definition finds the same virtual slot even if the
                ' override is non-public.
                If candidate.GetBaseDefinition().Equals(root) Then
                    Return candidate
                End If
            Next
            baseType = baseType.BaseType
        Loop
        Return root
    End Function

End Module
