' WPF binding converter that maps a Boolean to the C1 grid selection mode: True gives MultiRow and
' False gives SingleRow.
Imports System.Globalization
Imports System.Windows.Data
Imports C1.WPF.DataGrid

Namespace Prilelia.Excelerator.Sage200.Finance
	Public Class SelectionModeConvertor
		Implements IValueConverter

		Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
			' CBool(Nothing) is False, so a null binding value gives SingleRow.
			Return If(CBool(value), DataGridSelectionMode.MultiRow, DataGridSelectionMode.SingleRow)
		End Function

		Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
			' Any mode other than MultiRow, for example SingleRow, converts back to False.
			Return CInt(value) = DataGridSelectionMode.MultiRow
		End Function
	End Class
End Namespace
