' Multi-value converter that decides from three bound booleans whether an add button is shown.
Imports System.Windows
Imports System.Windows.Data

Namespace Prilelia.Excelerator.[Shared].UserControls.Helper
Public Class AddButtonVisibiltyConverter
    Implements IMultiValueConverter

    ''' <summary>
    ''' The button is Visible only when InHeader is False, RangeInUse is True and IsActive is False.
    ''' For example, an in-use, inactive, non-header row shows it, and the same row collapses it
    ''' once activated. InHeader is checked first and overrides the other two.
    ''' </summary>
    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IMultiValueConverter.Convert
        'Value is a boolean value returned in order as defined by the bindings 
        'param[0] = IsActive
        'param[1] = RangeInUse
        'param[2] = InHeader

        If values(2) Then
            Return Visibility.Collapsed
        End If

        Dim rangeInUse As Boolean = values(1)
        Dim isActive As Boolean = values(0)

        If rangeInUse = False Then
            Return Visibility.Collapsed
        End If

        If isActive Then
            Return Visibility.Collapsed
        Else
            Return Visibility.Visible
        End If



    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
End Namespace
