/*
 * Extends the C1 data grid so its multi-row selection can be bound: on each SelectionChanged event
 * the grid's current selection is copied into a SelectedItems dependency property. A binding in
 * OneWayToSource mode then carries that value out to the view model.
 */
using System;
using System.Windows;
using C1.WPF.DataGrid;

namespace Prilelia.Wpf.UserControls
{
	public class BindableMultiSelectDataGrid : C1DataGrid
	{
		public static readonly DependencyProperty SelectedItemsProperty =
			DependencyProperty.Register("SelectedItems", typeof(System.Collections.IList), typeof(BindableMultiSelectDataGrid),
			new PropertyMetadata((System.Collections.IList)null));

		public System.Collections.IList SelectedItems
		{
			get { return (System.Collections.IList)GetValue(SelectedItemsProperty); }
			// The grid fills the property itself through SetValue, and bindings bypass CLR
			// setters, so this throws only when code assigns the property directly.
			set
			{ throw new Exception("This property is read-only. To bind to it you must use 'Mode=OneWayToSource'."); }
		}

		public BindableMultiSelectDataGrid()
		{
			base.SelectionChanged += new EventHandler<DataGridSelectionChangedEventArgs>(GridSelectionChanged);
		}

		public event EventHandler<DataGridRowEventArgs> RowMouseDoubleClick;
		private void Row_DoubleClick(object sender,
					System.Windows.Input.MouseButtonEventArgs e)
		{
		}

		private void GridSelectionChanged(Object sender, DataGridSelectionChangedEventArgs e)
		{
			SetValue(SelectedItemsProperty, (Object[])base.SelectedItems);
		}
	}
}
