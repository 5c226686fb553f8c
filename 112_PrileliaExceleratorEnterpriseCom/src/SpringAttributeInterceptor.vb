' Base for interceptors that act only on methods marked with the attribute type a subclass
' supplies; attributes on overridden base methods count only if Inherit is overridden to return
' True.
Imports System.Reflection
Imports Spring.Aop

Public MustInherit Class SpringAttributeInterceptor

    Private _attribute As Type
    Protected MustOverride ReadOnly Property Attribute() As Type

    Protected Overridable ReadOnly Property Inherit() As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Function CheckForAttribute(ByVal method As MethodInfo) As Boolean

        Dim result As Boolean = False

        If (method.IsDefined(Attribute, Inherit)) Then
            result = True
        End If

        Return result

    End Function

End Class
