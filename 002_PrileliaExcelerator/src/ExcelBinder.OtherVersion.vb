' A reflection Binder that changes only how values are converted. Every lookup and reordering
' member forwards to Type.DefaultBinder unchanged, while ChangeType converts an incoming value to
' the target type. Nullable targets of Double, Date, Decimal, Integer or Short are converted to
' the underlying type first. Other targets go to Convert.ChangeType with the given culture. The
' caller sets CurrentRange before a conversion so that a failure message can name the range the
' value came from.
Imports System.Globalization
Imports System.Reflection
Imports Prilelia.Excelerator.Exceptions

Namespace Prilelia.Excelerator
Friend Class ExcelBinder : Inherits Binder
    ''' <summary>
    ''' Read only when building the conversion error message, and it keeps the last assigned value,
    ''' so it must be updated before each conversion for the message to name the right range.
    ''' </summary>
    Public Property CurrentRange As String

    Public Overrides Function BindToField(ByVal bindingAttr As BindingFlags, ByVal match() As FieldInfo, ByVal value As Object, ByVal culture As System.Globalization.CultureInfo) As System.Reflection.FieldInfo
        Return Type.DefaultBinder.BindToField(bindingAttr, match, value, culture)
    End Function

    Public Overrides Function BindToMethod(ByVal bindingAttr As BindingFlags, ByVal match() As MethodBase, ByRef args() As Object, ByVal modifiers() As ParameterModifier, ByVal culture As System.Globalization.CultureInfo, ByVal names() As String, ByRef state As Object) As System.Reflection.MethodBase
        Return Type.DefaultBinder.BindToMethod(bindingAttr, match, args, modifiers, culture, names, state)
    End Function

    Public Overrides Function ChangeType(ByVal value As Object, ByVal type As Type, ByVal culture As System.Globalization.CultureInfo) As Object
        ' Convert.ChangeType does not accept Nullable(Of T) targets, so these are converted to T
        ' instead; a boxed T is accepted where T? is expected. For example, the string "12" with
        ' an Integer? target becomes 12 through CInt.
        If Nullable.GetUnderlyingType(type) IsNot Nothing Then
            If type.GetGenericArguments()(0) Is GetType(Double) Then
                Return CDbl(value)
            ElseIf type.GetGenericArguments()(0) Is GetType(Date) Then
                Return CDate(value)
            ElseIf type.GetGenericArguments()(0) Is GetType(Decimal) Then
                Return CDec(value)
            ElseIf type.GetGenericArguments()(0) Is GetType(Integer) Then
                Return CInt(value)
            ElseIf type.GetGenericArguments()(0) Is GetType(Short) Then
                Return CShort(value)
            End If
        End If


        ' Nullable types not listed above fall through to this call as well.
        Try
            Return Convert.ChangeType(value, type, culture)
        Catch ex As NotSupportedException
            ' Only NotSupportedException is rewrapped with the value and CurrentRange; the bare
            ' Throw below rethrows any other exception unchanged.
            Throw New ExceleratorException("Unable to convert the value " & value & " in range:" & CurrentRange)
        Catch
            Throw
        End Try
    End Function

    Public Overrides Sub ReorderArgumentArray(ByRef args() As Object, ByVal state As Object)
        Type.DefaultBinder.ReorderArgumentArray(args, state)
    End Sub

    Public Overrides Function SelectMethod(ByVal bindingAttr As BindingFlags, ByVal match() As MethodBase, ByVal types() As Type, ByVal modifiers() As ParameterModifier) As System.Reflection.MethodBase
        Return Type.DefaultBinder.SelectMethod(bindingAttr, match, types, modifiers)
    End Function

    Public Overrides Function SelectProperty(ByVal bindingAttr As BindingFlags, ByVal match() As PropertyInfo, ByVal returnType As Type, ByVal indexes() As Type, ByVal modifiers() As ParameterModifier) As System.Reflection.PropertyInfo
        Return Type.DefaultBinder.SelectProperty(bindingAttr, match, returnType, indexes, modifiers)
    End Function
End Class
End Namespace
