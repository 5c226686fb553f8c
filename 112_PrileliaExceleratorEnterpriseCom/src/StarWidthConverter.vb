' One-way WPF converter that turns a bound ListView into the width left over after subtracting 105
' from its actual width.
Imports System.Windows.Data
Imports System.Windows.Controls

Public Class StarWidthConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert


        ' A ListView 400 wide gives 295; a value that is not a ListView makes the cast throw.
        Dim width As Double = CType(value, System.Windows.Controls.ListView).ActualWidth

        width = width - 105

        Return width
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack

        'no need to convert back
        Return Nothing


    End Function

End Class
