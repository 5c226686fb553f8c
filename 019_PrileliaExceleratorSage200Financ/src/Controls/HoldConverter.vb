' Turns a bound Boolean value into the text "Yes" or "No" for display in WPF bindings.
Imports System.Globalization
Imports System.Windows.Data

Namespace Prilelia.Excelerator.Sage200.Finance.Controls

	Public Class HoldConverter
		Implements IValueConverter

		Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
			Dim Result As String
			' CBool makes Nothing and numeric zero False, giving "No", while any other number or
			' the string "True" gives "Yes".
			If Not CBool(value) Then
				Result = "No"
			Else
				Result = "Yes"
			End If
			Return Result
		End Function

		Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
			Return Nothing
		End Function
	End Class
End Namespace
