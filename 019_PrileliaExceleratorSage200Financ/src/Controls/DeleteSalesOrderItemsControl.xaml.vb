' Code-behind for a control that lists sales order items in a grid, lets the user tick rows, and
' on OK passes the ticked row numbers to a handler supplied by the caller. Callers set ItemSource
' (stored as the DataContext), DefaultBindProperties and GridBoundType, then call SetBindings. The
' checkbox handler keeps _selectedIndex in step with the ticks, and both buttons close the hosting
' Windows Forms window.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Interop
Imports System.Windows.Media
Imports C1.WPF.DataGrid
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder
Imports Prilelia.Wpf.ViewModels

Namespace Prilelia.Excelerator.Sage200.Finance.Controls
	''' <summary>
	''' Interaction logic for DeleteSalesOrderItemsControl.xaml
	''' </summary>
	Partial Public Class DeleteSalesOrderItemsControl
		Inherits UserControl

		Public Property ItemSource As Header.SalesOrderDTOBase
			Get
				' The getter casts the DataContext, so it throws if the DataContext holds some
				' other type.
				Return CType(Me.DataContext, Header.SalesOrderDTOBase)
			End Get
			Set(value As Header.SalesOrderDTOBase)
				Me.DataContext = value
			End Set
		End Property

		Private _DefaultBindProperties As List(Of String)
		Public Property DefaultBindProperties() As List(Of String)
			Get
				Return Me._DefaultBindProperties
			End Get
			Set(ByVal value As List(Of String))
				Me._DefaultBindProperties = value
			End Set
		End Property

		Private _GridBoundType As Type
		Public Property GridBoundType() As Type
			Get
				Return Me._GridBoundType
			End Get
			Set(ByVal value As Type)
				Me._GridBoundType = value
			End Set
		End Property

		Private _OkReturnHandler As OkHandler
		Public Property OkReturnHandler As OkHandler
			Get
				Return _OkReturnHandler
			End Get
			Set(value As OkHandler)
				_OkReturnHandler = value
			End Set
		End Property

		Private _isOk As Boolean
		Public ReadOnly Property IsOk As Boolean
			Get
				Return _isOk
			End Get
		End Property

		''' <summary>
		''' Holds the 1-based row numbers of ticked rows. For example, ticking the grid's first row
		''' (index 0) stores 1.
		''' </summary>
		Private _selectedIndex As New List(Of Integer)

		Private Sub SetDisplayProperties()
			With grdItems
				' DefaultBindProperties must be set before this runs. Each name becomes the
				' column's binding path, sort path, filter path and header.
				For Each elem In DefaultBindProperties
					Dim col As New C1.WPF.DataGrid.DataGridTextColumn
					col.Binding = New Binding(elem)

					col.SortMemberPath = elem
					col.FilterMemberPath = elem

					col.Header = elem
					.Columns.Add(col)
				Next
			End With
		End Sub

		Public Sub SetBindings()
			SetDisplayProperties()
			' Columns are built from the list before MergeColumns extends it, so names the merge
			' adds get no column during this call.
			MergeColumns()
		End Sub

		Private Sub MergeColumns()
			' A property is added only if it is not already listed and its type is primitive or
			' String. For example, Decimal and DateTime are not IsPrimitive, so they are skipped.
			For Each elem In GridBoundType.GetProperties()
				If (DefaultBindProperties.Contains(elem.Name)) Then Continue For
				If elem.PropertyType.IsPrimitive OrElse elem.PropertyType Is GetType(String) Then
					DefaultBindProperties.Add(elem.Name)
				End If
			Next
		End Sub

		Private Sub OnExit(sender As Object, e As EventArgs) Handles btnOk.Click, btnCancel.Click
			' Both buttons share this handler, and OK is told apart from Cancel by the button's
			' Name.
			Me._isOk = DirectCast(sender, Button).Name = "btnOk"

			If _isOk Then
				' OkReturnHandler must be set before OK is pressed. If it returns True, the ticks
				' are cleared and the grid reloads; if it returns False, the ticks are kept.
				If Me.OkReturnHandler(_selectedIndex, Me.ItemSource) Then
					_selectedIndex.Clear()
					grdItems.Reload(True)
				End If
			End If
			' Finds the Windows Forms form that hosts this WPF content through the clicked
			' button's HwndSource handle, then closes it on both OK and Cancel.
			Dim hostingWindow = System.Windows.Forms.Control.FromChildHandle(CType(PresentationSource.FromVisual(CType(sender, Visual)), HwndSource).Handle).FindForm()
			hostingWindow.Close()
		End Sub

		Private Sub OnCheckedChanged(sender As Object, e As RoutedEventArgs)
			' Expects the checkbox to sit directly inside a DataGridCellPresenter. Unticking
			' removes the first matching row number.
			Dim value = CInt(DirectCast(DirectCast(sender, CheckBox).Parent, DataGridCellPresenter).Cell.Row.Index) + 1
			If (DirectCast(sender, CheckBox).IsChecked.GetValueOrDefault) Then
				_selectedIndex.Add(value)
			Else
				_selectedIndex.Remove(value)
			End If
		End Sub

	End Class
End Namespace
