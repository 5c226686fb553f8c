' One-way WPF converter that turns a bound value into a Boolean flag showing whether a mandatory
' string has been supplied.
Imports System.Globalization
Imports System.Windows.Data

Namespace Prilelia.Excelerator.Shared
    Public Class MandatoryStringValidatorConverter
        Implements IValueConverter

        #Region " IValueConverter Members "

        Public Function Convert(ByVal value As Object, 
                                ByVal targetType As Type, 
                                ByVal parameter As Object, 
                                ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert

            ' TryCast yields Nothing for non-string values, so an Integer 5 gives False. Only
            ' emptiness is tested, so " " gives True.
            If String.IsNullOrEmpty(TryCast(value, String)) Then
                Return False
            Else
                Return True
            End If
        End Function

        Public Function ConvertBack(ByVal value As Object, 
                                    ByVal targetType As Type, 
                                    ByVal parameter As Object, 
                                    ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

            ' Any binding that pushes a value back through this converter raises this exception.
            Throw New NotImplementedException()

        End Function

        #End Region

    End Class

End Namespace
