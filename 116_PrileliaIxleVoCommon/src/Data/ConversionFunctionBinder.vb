Imports System.Globalization
Imports System.Reflection

Namespace Data
    ''' <summary>
    ''' Lets PropertyInfo.SetValue convert a value read from the database through a binding's
    ''' ConversionBinder (ConvertFrom) when the value is not already of the property's type.
    ''' </summary>
    Public Class ConversionFunctionBinder
        Inherits Binder

        ''' <summary>
        ''' The only conversion source: every ChangeType call goes through this ConversionBinder's
        ''' ConvertFrom. It is set once, in the constructor, and never replaced.
        ''' </summary>
        Private ReadOnly _conversion As ConversionBinder

        Public Sub New(conversion As ConversionBinder)
            _conversion = conversion
        End Sub

        ''' <summary>
        ''' The target type and culture are ignored, so ConvertFrom alone decides the result.
        ''' Whatever it returns is handed back to SetValue as is, and that value must still fit the
        ''' property's type.
        ''' </summary>
        Public Overrides Function ChangeType(value As Object, type As Type, culture As CultureInfo) As Object
            Return _conversion.ConvertFrom(value)
        End Function

        ''' <summary>
        ''' This and every other binding step below go straight to Type.DefaultBinder. Field, method
        ''' and property selection and argument reordering therefore behave as if no custom binder
        ''' were given. Only value conversion differs.
        ''' </summary>
        Public Overrides Function BindToField(bindingAttr As BindingFlags, match() As FieldInfo, value As Object, culture As CultureInfo) As FieldInfo
            Return Type.DefaultBinder.BindToField(bindingAttr, match, value, culture)
        End Function

        Public Overrides Function BindToMethod(bindingAttr As BindingFlags, match() As MethodBase, ByRef args() As Object, modifiers() As ParameterModifier, culture As CultureInfo, names() As String, ByRef state As Object) As MethodBase
            Return Type.DefaultBinder.BindToMethod(bindingAttr, match, args, modifiers, culture, names, state)
        End Function

        Public Overrides Sub ReorderArgumentArray(ByRef args() As Object, state As Object)
            Type.DefaultBinder.ReorderArgumentArray(args, state)
        End Sub

        Public Overrides Function SelectMethod(bindingAttr As BindingFlags, match() As MethodBase, types() As Type, modifiers() As ParameterModifier) As MethodBase
            Return Type.DefaultBinder.SelectMethod(bindingAttr, match, types, modifiers)
        End Function

        Public Overrides Function SelectProperty(bindingAttr As BindingFlags, match() As PropertyInfo, returnType As Type, indexes() As Type, modifiers() As ParameterModifier) As PropertyInfo
            Return Type.DefaultBinder.SelectProperty(bindingAttr, match, returnType, indexes, modifiers)
        End Function
    End Class
End Namespace
