Imports System.Globalization
Imports System.Windows.Data

Namespace Prilelia.Excelerator.Shared
    ''' <summary>
    ''' True for a value that is set, False for Nothing.
    ''' </summary>
    Public Class CNullToBooleanConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' Any value that is not Nothing gives True, even False or 0.
            Return value IsNot Nothing
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Binding.DoNothing tells the binding to leave the source unchanged, so values never
            ' flow back.
            Return Binding.DoNothing
        End Function
    End Class
End Namespace
