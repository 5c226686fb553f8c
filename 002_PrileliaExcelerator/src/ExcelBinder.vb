' Converts values to .NET target types for reflection calls that accept a custom Binder, and
' leaves member matching to the default binder. Nullable targets over Double, DateTime, Decimal,
' Integer and Short are converted with the VB conversion functions for the underlying type. Every
' other target goes through Convert.ChangeType with the caller's culture. CurrentRange should be
' set before a conversion so that a conversion error can name the range being read.
#Region " Imports "

Imports System.Globalization
Imports System.Reflection

Imports Prilelia.Excelerator.Exceptions

#End Region ' Imports

Namespace Prilelia.Excelerator

    ''' <summary>
    ''' Every member except ChangeType forwards unchanged to Type.DefaultBinder, so field, method
    ''' and property selection behave as in ordinary reflection.
    ''' </summary>
    Class ExcelBinder
        Inherits Binder

#Region " Public Properties "

        Public Property CurrentRange As String

#End Region ' Public Properties

#Region " Methods "

        Public Overrides Function BindToField(bindingAttr As BindingFlags, match() As FieldInfo, value As Object, culture As CultureInfo) As FieldInfo
            Return Type.DefaultBinder.BindToField(bindingAttr, match, value, culture)
        End Function

        Public Overrides Function BindToMethod(bindingAttr As BindingFlags, match() As MethodBase, ByRef args() As Object, modifiers() As ParameterModifier, culture As CultureInfo, names() As String, ByRef state As Object) As MethodBase
            Return Type.DefaultBinder.BindToMethod(bindingAttr, match, args, modifiers, culture, names, state)
        End Function

        Public Overrides Function ChangeType(value As Object, type As Type, culture As CultureInfo) As Object
            ' For Nullable(Of X), X is the first generic argument. For example, ChangeType("12",
            ' GetType(Integer?), culture) takes the CInt branch and returns 12.
            If Nullable.GetUnderlyingType(type) IsNot Nothing Then
                If type.GetGenericArguments()(0) Is GetType(Double) Then
                    ' These VB conversions parse strings with the current thread culture, not the
                    ' culture argument. A Nothing value becomes zero, or the default date in the
                    ' CDate branch.
                    Return CDbl(value)
                ElseIf type.GetGenericArguments()(0) Is GetType(DateTime) Then
                    Return CDate(value)
                ElseIf type.GetGenericArguments()(0) Is GetType(Decimal) Then
                    Return CDec(value)
                ElseIf type.GetGenericArguments()(0) Is GetType(Integer) Then
                    Return CInt(value)
                ElseIf type.GetGenericArguments()(0) Is GetType(Short) Then
                    Return CShort(value)
                End If
            End If

            ' Nullable targets over other types, such as Boolean?, also reach this call with the
            ' nullable type itself.
            Try
                Return Convert.ChangeType(value, type, culture)
            Catch ex As NotSupportedException
                ' Only NotSupportedException is wrapped. The message joins the value's text with
                ' CurrentRange, and a Nothing value prints as empty.
                Throw New ExceleratorException("Unable to convert the value " & value & " in range:" & CurrentRange)
            Catch ex As Exception
                ' Any other failure, such as a FormatException from an unparsable string, is
                ' rethrown with its original stack trace.
                Throw
            End Try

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

#End Region ' Methods

    End Class

End Namespace
