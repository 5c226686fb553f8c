' Formats a bound date as display text for one-way WPF bindings.
Imports System.Globalization
Imports System.Windows.Data

Namespace Prilelia.Excelerator.Sage200.Finance.Controls

	Public Class DateFormatConverter
		Implements IValueConverter

		Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
			' The short date pattern comes from the current thread culture, not the culture
			' argument, and CDate throws on values not convertible to dates.
			Return CDate(value).ToString(DateTimeFormatInfo.CurrentInfo.ShortDatePattern)
		End Function

		Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
			Return Nothing
		End Function
	End Class
End Namespace
