Imports Prilelia.Licence
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Globalization
Imports System.Windows.Documents
Imports System.Windows

Namespace UserControls.Licence.Support
''' <summary>
''' This converter will turn null or empty date fields into empty strings.
''' </summary>
Public Class DateAndTimeConverter
	Implements IValueConverter

	''' <summary>
	''' Convert the value
	''' </summary>
	''' <param name="value">value The value object produced by the source</param>
	''' <param name="targetType">targetType The value type to convert to</param>
	''' <param name="parameter">parameter The optional parameter to use</param>
	''' <param name="culture">culture the culture to use in the converter</param>
	''' <returns>The value with the change applied. If the value cannot be converted, DependencyProperty.UnsetValue may be returned</returns>
	Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
		' IsDate accepts a Date or a string that parses as one, so Nothing gives a blank.
		' Comparing with Nothing also blanks the default Date value. ToShortDateString uses the
		' thread's current culture, not the culture argument.
		If IsDate(value) AndAlso CDate(value) <> Nothing Then
			Return CDate(value).ToShortDateString()
		Else
			Return String.Empty
		End If
	End Function

	''' <summary>
	''' Convert the value
	''' </summary>
	''' <param name="value">The value object produced by the source</param>
	''' <param name="targetType">The object this has to be converted to</param>
	''' <param name="parameter">he optional parameter to use</param>
	''' <param name="culture">the culture to use in the converter</param>
	''' <returns>The value with the change applied. If the value cannot be converted, DependencyProperty.UnsetValue may be returned</returns>
	Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
		' Only one-way bindings may use this converter, because writing back always throws.
		Throw New NotImplementedException()
	End Function
End Class

''' <summary>
''' Value converter to added a tick or nothing depending on the value
''' </summary>
Public Class DemoValueConverter
	Implements IValueConverter

	''' <summary>
	''' Convert the value to check mark if true
	''' </summary>
	''' <param name="value"></param>
	''' <param name="targetType"></param>
	''' <param name="parameter"></param>
	''' <param name="culture"></param>
	''' <returns></returns>
	Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
		Dim boolValue As Boolean

		' Boolean.TryParse accepts "True" or "false" in any case, with surrounding spaces. Any
		' other text, or false, gives an empty string.
		If Boolean.TryParse(value.ToString(), boolValue) AndAlso boolValue Then
			Dim span = New Span()
			span.Inlines.Add(New Run(ChrW(&H2714)))
			' A Span is returned for true but a String otherwise, so the target must accept either
			' kind of content.
			Return span
		Else
			Return String.Empty
		End If
	End Function

	''' <summary>
	''' Convert the value back
	''' </summary>
	''' <param name="value"></param>
	''' <param name="targetType"></param>
	''' <param name="parameter"></param>
	''' <param name="culture"></param>
	''' <returns></returns>
	Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
		Throw New NotImplementedException()
	End Function
End Class

''' <summary>
''' A simple validation class to ensure that the number is a positive integer
''' </summary>
Public Class DurationValidation
	Inherits ValidationRule
	Public Overrides Function Validate(value As Object, cultureInfo As CultureInfo) As ValidationResult
		Dim result As ValidationResult
		Dim number As Integer

		' Text with a decimal point, and values above Int32.MaxValue, fail TryParse and get the
		' same message as zero or negatives.
		If Integer.TryParse(value, number) = False Then
			result = New ValidationResult(False, "Please enter a valid number of durations")
		ElseIf number < 1 Then
			result = New ValidationResult(False, "Please enter a valid number of durations")
		Else
			result = New ValidationResult(True, Nothing)
		End If

		Return result
	End Function
End Class

''' <summary>
''' A simple validation class to ensure that the number id an integer
''' </summary>
Public Class LicenceIDValidation
	Inherits ValidationRule
	Public Overrides Function Validate(value As Object, cultureInfo As CultureInfo) As ValidationResult
		Dim result As ValidationResult
		Dim number As Integer

		' Same rule as DurationValidation: IDs must be whole numbers from 1 up to Int32.MaxValue.
		If Integer.TryParse(value, number) = False Then
			result = New ValidationResult(False, "Please enter a valid licence ID")
		ElseIf number < 1 Then
			result = New ValidationResult(False, "Please enter a valid licence ID")
		Else
			result = New ValidationResult(True, Nothing)
		End If

		Return result
	End Function
End Class

''' <summary>
''' Validation class to ensure the first name and/or last name contains something
''' </summary>
Public Class NameValidation
	Inherits ValidationRule
	''' <summary>
	''' Validate the value
	''' </summary>
	''' <param name="value">The value to be checked against</param>
	''' <param name="cultureInfo">The culture to be used in the rule</param>
	''' <returns>The result of the validation</returns>
	Public Overrides Function Validate(value As Object, cultureInfo As CultureInfo) As ValidationResult
		Dim result As ValidationResult
		' String.IsNullOrEmpty treats Nothing as empty, so Nothing is rejected here. Whitespace-only text
		' still passes.
		If String.IsNullOrEmpty(CStr(value)) Then
			result = New ValidationResult(False, "Please enter")
		Else
			result = New ValidationResult(True, Nothing)
		End If

		Return result
	End Function
End Class
End Namespace
