Imports System.Windows.Controls
Imports Prilelia.DTO.Base

Namespace Prilelia.Excelerator.Sage200.Finance.Controls
Public Class LedgerAllocationControl
	Public Sub New()
		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
	End Sub

	Private Sub OnAllocateChanged(sender As Object, e As Windows.RoutedEventArgs)
		Dim textbox = CType(sender, TextBox)
		' The text box must sit directly inside a DataGridCellPresenter, or this cast throws.
		Dim cell = CType(textbox.Parent, C1.WPF.DataGrid.DataGridCellPresenter).Cell

		Dim row As Decimal = cell.Row.Index
	End Sub
End Class
End Namespace
