/*
 * Sets up a read-only grid that can be sorted and filtered. Its data, selection, selection mode,
 * height limit and grouping are all bound to properties of the DataContext. The DataContextChanged
 * handler stores the new BasicBrowseViewModel in _vm, and the column-reorder, selection, filter
 * and double-click handlers all read _vm. The first three do nothing while _vm is null. The view
 * model supplies the column collection and receives a callback that reports whether the grid shows
 * any rows.
 */
using System;
using System.Windows;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Controls;
using System.Windows.Media;
using Prilelia.Wpf.UserControls;
using Prilelia.Wpf.Core;
using Prilelia.Wpf.Converters;
using C1.WPF.DataGrid;
using Prilelia.Excelerator.UI.ViewModels;

namespace Prilelia.Excelerator.UI.UserControls
{
	public class BrowseSelect : BindableMultiSelectDataGrid
	{
		/// <summary>
		/// Holds the view model from the latest DataContext change, or null when the DataContext is
		/// not a BasicBrowseViewModel.
		/// </summary>
		private BasicBrowseViewModel _vm;
		
		public BrowseSelect()
		{
			VerticalAlignment = VerticalAlignment.Stretch;
			HorizontalAlignment = HorizontalAlignment.Stretch;
			GroupingPanelBackground = Brushes.Transparent;
			AutoGenerateColumns = false;
			IsReadOnly = true;
			CanUserSort = true;            
			CanUserFilter = true;
			CanUserAddRows = false;
			CanUserRemoveRows = false;
			Height = Double.NaN;
			Width = Double.NaN;
			HorizontalScrollBarVisibility = System.Windows.Controls.ScrollBarVisibility.Auto;
			VerticalScrollBarVisibility = System.Windows.Controls.ScrollBarVisibility.Auto;

			var itemSourceBinding = new Binding("SourceData");
			SetBinding(C1DataGrid.ItemsSourceProperty, itemSourceBinding);

			var selectedItemsBinding = new Binding("SourceHighlightedItems");
			// OneWayToSource pushes the grid's selected items to the view model and never reads
			// them back.
			selectedItemsBinding.Mode = BindingMode.OneWayToSource;
            SetBinding(BindableMultiSelectDataGrid.SelectedItemsProperty, selectedItemsBinding);

			var selectionModeBinding = new Binding("ShowMultipleRecordsForSelection");
			// The converter turns the view model's multiple-record flag into the grid's selection
			// mode.
			selectionModeBinding.Converter = new GridSelectionModeConverter();
			SetBinding(C1DataGrid.SelectionModeProperty, selectionModeBinding);

			var selectedIndex = new Binding("SelectedSourceIndex");
			SetBinding(C1DataGrid.SelectedIndexProperty, selectedIndex);

			var maxHeightBinding = new Binding("SourceGridMaxHeight");
			SetBinding(MaxHeightProperty, maxHeightBinding);

			Binding groupByBinding = new Binding("ShowGroupByArea");
            SetBinding(C1DataGrid.CanUserGroupProperty, groupByBinding);

            // Double-clicks are caught through an event setter in the row style, so every row
            // raises Row_DoubleClick.
            Style style = new Style(typeof(DataGridRowPresenter));
            style.Setters.Add(new EventSetter(Button.MouseDoubleClickEvent, new MouseButtonEventHandler(Row_DoubleClick)));
            RowStyle = style;

            // Keep in sync with columns
            ColumnReordered += (r, s) => _vm?.ColumnsReordered.Execute(r);
            SelectionChanged += (x, y) => _vm?.SourceSelectionChanged.Execute(x);
            // Synchronise the filtered records count
            FilterChanged += (by, @do) => { if (_vm != null) _vm.FilteredRowCount = (by as C1DataGrid).Rows.Count; };

            // View model hooks are attached here, so every new DataContext adds another set of
            // property subscriptions; the grid event handlers above are attached once and use _vm.
            DataContextChanged += (o, e) =>
			{
				var vm = e.NewValue as BasicBrowseViewModel;
				_vm = vm;
				if (vm == null)
					return;

				// Show Column Filters work-around.  Binding directly to the CanUserFilter did not work.
				PropertyChangedSubscription.Create(vm, nameof(vm.ShowColumnFilters),
					(s, c) => CanUserFilter = vm.ShowColumnFilters);
				
				// Binding directly to the MinHeight did not works 
				PropertyChangedSubscription.Create(vm, nameof(vm.SourceData),
					(s, c) =>
					{
						// Whenever the data source changes, the minimum height is raised to at
						// least the current rendered height, so the grid does not shrink when the
						// rows are replaced. For example, MinHeight 0 and ActualHeight 240 give
						// 240.
						MinHeight = Math.Max(MinHeight, ActualHeight);
					});
                // Lets the view model ask whether the grid currently shows any rows, for example
                // after a filter.
                vm.RecordsVisibleInSourceFunc = () => Rows.Count > 0;
				C1DataGridColumnsBehavior.SetBindableColumns(this, vm.ColumnCollection);
			};			
		}

		private void Row_DoubleClick(object sender, MouseButtonEventArgs e)
        {
            _vm.SourceMouseDoubleClick.Execute(this);
        }
    }
}
