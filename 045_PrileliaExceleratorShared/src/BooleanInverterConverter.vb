Imports System.Globalization
Imports System.Windows.Data

Namespace Prilelia.Excelerator.Shared
    ''' <summary>
    ''' Binds a Boolean to its opposite.
    ''' </summary>
    Public Class BooleanInverterConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' Anything other than a boxed True gives True, including False, Nothing and any
            ' non-Boolean value. Only True gives False.
            Return Not (TypeOf value Is Boolean AndAlso CBool(value))
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' ConvertBack applies the same inversion, so a two-way binding writes the opposite
            ' value back to the source.
            Return Not (TypeOf value Is Boolean AndAlso CBool(value))
        End Function
    End Class
End Namespace
