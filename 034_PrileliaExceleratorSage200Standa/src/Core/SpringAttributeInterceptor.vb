' Base for attribute-driven interceptors. A subclass names the attribute type, and
' CheckForAttribute reports whether a given method is decorated with it.
Imports System.Reflection

Namespace Prilelia.Excelerator.Sage200.Standard.Core
Public MustInherit Class SpringAttributeInterceptor
    Protected MustOverride ReadOnly Property Attribute As System.Type
    ''' <summary>
    ''' Passed to IsDefined; with False, attributes on overridden base methods are ignored unless a
    ''' subclass returns True.
    ''' </summary>
    Protected Overridable ReadOnly Property Inherit As Boolean
        Get
            Return False
        End Get
    End Property

    Private _attribute As System.Type

    Protected Function CheckForAttribute(ByVal method As MethodInfo) As Boolean
        Dim result As Boolean = False
        If method.IsDefined(Me.Attribute, Inherit) Then
            result = True
        End If
        Return result
    End Function


End Class
End Namespace
