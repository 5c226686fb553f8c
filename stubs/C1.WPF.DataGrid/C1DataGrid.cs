// Stand-in for ComponentOne's C1.WPF.DataGrid.C1DataGrid (not to be had): a WPF control that holds
// columns, one row for each item of ItemsSource (as its default view shows them, so a view filter
// applies) and the selected rows. Only compiled here: WPF does not run under Mono. Own code,
// written from the program's calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Markup;
using System.Windows.Media;

[assembly: XmlnsDefinition("http://schemas.componentone.com/winfx/2006/xaml", "C1.WPF.DataGrid")]
[assembly: XmlnsDefinition("http://schemas.componentone.com/winfx/2006/xaml/grid", "C1.WPF.DataGrid")]
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("C1.WPF.DataGrid.Filters.4")]

namespace C1.WPF.DataGrid
{
    public partial class C1DataGrid : Control
    {
        public static readonly DependencyProperty ItemsSourceProperty = DependencyProperty.Register(
            nameof(ItemsSource), typeof(IEnumerable), typeof(C1DataGrid),
            new PropertyMetadata(null, (d, e) => ((C1DataGrid)d).Reload(false)));

        public static readonly DependencyProperty SelectedIndexProperty = DependencyProperty.Register(
            nameof(SelectedIndex), typeof(int), typeof(C1DataGrid),
            new FrameworkPropertyMetadata(-1, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((C1DataGrid)d).Select((int)e.NewValue)));

        public static readonly DependencyProperty SelectionModeProperty = DependencyProperty.Register(
            nameof(SelectionMode), typeof(DataGridSelectionMode), typeof(C1DataGrid), new PropertyMetadata(DataGridSelectionMode.ExtendedRows));

        public static readonly DependencyProperty CanUserGroupProperty = DependencyProperty.Register(
            nameof(CanUserGroup), typeof(bool), typeof(C1DataGrid), new PropertyMetadata(false));

        public C1DataGrid()
        {
            Selection = new DataGridSelection(this);
        }

        public event EventHandler<DataGridSelectionChangedEventArgs> SelectionChanged;
        public event EventHandler<DataGridColumnEventArgs> ColumnReordered;
        public event EventHandler<DataGridRowEventArgs> LoadedRowPresenter;

        /// <summary>Raised when a filter has changed the rows shown.</summary>
        public event EventHandler FilterChanged;

        public IEnumerable ItemsSource
        {
            get { return (IEnumerable)GetValue(ItemsSourceProperty); }
            set { SetValue(ItemsSourceProperty, value); }
        }

        public DataGridColumnCollection Columns { get; } = new DataGridColumnCollection();
        public DataGridRowCollection Rows { get; } = new DataGridRowCollection();
        public DataGridSelection Selection { get; }

        public bool AutoGenerateColumns { get; set; } = true;
        public bool IsReadOnly { get; set; }
        public bool CanUserAddRows { get; set; } = true;
        public bool CanUserEditRows { get; set; } = true;
        public bool CanUserFilter { get; set; } = true;
        public bool CanUserSort { get; set; } = true;
        public bool CanUserRemoveRows { get; set; } = true;

        public bool CanUserGroup
        {
            get { return (bool)GetValue(CanUserGroupProperty); }
            set { SetValue(CanUserGroupProperty, value); }
        }
        public bool CanUserReorderColumns { get; set; } = true;
        public bool AllowAddNew { get; set; }
        public bool AllowDelete { get; set; }
        public DataGridSelectionMode SelectionMode
        {
            get { return (DataGridSelectionMode)GetValue(SelectionModeProperty); }
            set { SetValue(SelectionModeProperty, value); }
        }

        public DataGridHeadersVisibility HeadersVisibility { get; set; } = DataGridHeadersVisibility.All;
        public DataGridGridLinesVisibility GridLinesVisibility { get; set; } = DataGridGridLinesVisibility.All;
        public ScrollBarVisibility HorizontalScrollBarVisibility { get; set; } = ScrollBarVisibility.Auto;
        public ScrollBarVisibility VerticalScrollBarVisibility { get; set; } = ScrollBarVisibility.Auto;
        public Brush GroupingPanelBackground { get; set; }
        public DataGridLength RowHeight { get; set; } = DataGridLength.Auto;
        public double MinRowHeight { get; set; }
        public Brush RowBackground { get; set; }
        public Brush AlternatingRowBackground { get; set; }
        public Brush BrushAddNewRow { get; set; }
        public Style RowStyle { get; set; }

        /// <summary>Columns with a filter of their own; filtering here is the full-text kind only.</summary>
        public DataGridColumn[] FilteredColumns => new DataGridColumn[0];

        public DataGridRow CurrentRow => Selection.SelectedRows.LastOrDefault();

        public DataGridCell CurrentCell { get; private set; }

        /// <summary>The current row's index, -1 when no row is selected.</summary>
        public int SelectedIndex
        {
            get { return (int)GetValue(SelectedIndexProperty); }
            set { SetValue(SelectedIndexProperty, value); }
        }

        public object SelectedItem => CurrentRow?.DataItem;

        /// <summary>The selected rows' items (an array).</summary>
        public IList<object> SelectedItems => Selection.SelectedRows.Select(r => r.DataItem).ToArray();

        /// <summary>Rebuilds the rows from ItemsSource; keepState keeps the selected items selected.</summary>
        public void Reload(bool keepState)
        {
            var selected = keepState ? SelectedItems : new List<object>();
            Selection.Clear();
            var items = ItemsSource == null ? Enumerable.Empty<object>() : CollectionViewSource.GetDefaultView(ItemsSource).Cast<object>();
            Rows.Reset(items.Select((item, index) => new DataGridRow(item, index)));
            foreach (var row in Rows)
            {
                LoadedRowPresenter?.Invoke(this, new DataGridRowEventArgs(row));
                if (selected.Contains(row.DataItem))
                    Selection.Add(row, row);
            }
        }

        public void Refresh(bool keepState)
        {
            Reload(keepState);
        }

        public void Refresh(bool keepState, bool refreshRows, bool refreshColumns, bool refreshHeaders, bool refreshFilter)
        {
            // The four refresh flags are ignored in this stub, and every call rebuilds all rows as
            // Reload does, whereas the ComponentOne grid refreshes only the parts the flags name.
            Reload(keepState);
        }

        /// <summary>Shows the rows the items' view now lets through.</summary>
        internal void OnFilterChanged()
        {
            Reload(true);
            FilterChanged?.Invoke(this, EventArgs.Empty);
        }

        private void Select(int index)
        {
            if (index == (CurrentRow?.Index ?? -1))
                return;
            if (index < 0 || index >= Rows.Count)
            {
                Selection.Clear();
                return;
            }
            if (SelectionMode != DataGridSelectionMode.SingleRow)
                Selection.Clear();
            Selection.Add(Rows[index], Rows[index]);
        }

        /// <summary>Puts the current cell into edit; false when there is none or the grid is read-only.</summary>
        public bool BeginEdit()
        {
            // No cell enters edit mode in this stub; it only reports whether editing could begin,
            // whereas the ComponentOne grid's BeginEdit starts editing the current cell.
            return CurrentCell != null && !IsReadOnly && !CurrentCell.Column.IsReadOnly;
        }

        internal void OnSelectionChanged(IList<DataGridRow> added, IList<DataGridRow> removed)
        {
            var row = CurrentRow;
            var column = Columns.OrderBy(c => c.DisplayIndex).FirstOrDefault();
            CurrentCell = row == null || column == null ? null : new DataGridCell(row, column);
            SetCurrentValue(SelectedIndexProperty, row?.Index ?? -1);
            SelectionChanged?.Invoke(this, new DataGridSelectionChangedEventArgs(
                added.Count == 0 ? new DataGridCellsRange[0] : new[] { new DataGridCellsRange(added) },
                removed.Count == 0 ? new DataGridCellsRange[0] : new[] { new DataGridCellsRange(removed) }));
        }
    }
}
