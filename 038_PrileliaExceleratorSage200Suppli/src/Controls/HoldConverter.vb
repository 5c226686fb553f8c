' Turns a bound true/false value into "Yes" or "No" text for display; converting back is not
' supported and yields Nothing.
Imports System.Windows.Data

Namespace Prilelia.Excelerator.Sage200.SupplierPriceList.Controls
    Public Class HoldConverter : Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert

            ' CBool turns Nothing into False, so a null value shows "No".
            Return If(CBool(value), "Yes", "No")
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return Nothing
        End Function
    End Class
End Namespace
