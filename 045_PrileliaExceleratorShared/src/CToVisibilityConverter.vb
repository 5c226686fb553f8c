Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Prilelia.Excelerator.Shared
    ''' <summary>
    ''' Visible for True or any set value other than a Boolean, Collapsed for False or Nothing.
    ''' </summary>
    Public Class CToVisibilityConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' Booleans are tested first so that False collapses. Without this test, False would
            ' count as a set value and show as Visible.
            If TypeOf value Is Boolean Then Return If(CBool(value), Visibility.Visible, Visibility.Collapsed)
            Return If(value IsNot Nothing, Visibility.Visible, Visibility.Collapsed)
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Only Visibility.Visible gives True. Collapsed, Hidden, Nothing and any
            ' non-Visibility value give False.
            Return TypeOf value Is Visibility AndAlso CType(value, Visibility) = Visibility.Visible
        End Function
    End Class
End Namespace
