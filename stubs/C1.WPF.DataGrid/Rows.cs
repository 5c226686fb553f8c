// Stand-in for ComponentOne's C1.WPF.DataGrid rows, cells, selection and event arguments (not to
// be had). Only compiled here: WPF does not run under Mono. Own code, written from the program's
// calls.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace C1.WPF.DataGrid
{
    public enum DataGridSelectionMode { None, SingleRow, MultiRow, ExtendedRows }

    /// <summary>A row of the grid: the item it shows and its position.</summary>
    public partial class DataGridRow : FrameworkElement
    {
        internal DataGridRow(object dataItem, int index)
        {
            DataItem = dataItem;
            Index = index;
            Presenter = new DataGridRowPresenter { DataContext = dataItem };
        }

        public object DataItem { get; }
        public int Index { get; }

        /// <summary>The element that shows the row.</summary>
        public DataGridRowPresenter Presenter { get; }
    }

    public partial class DataGridRowPresenter : Control
    {
    }

    public partial class DataGridCellsPresenter : Control
    {
    }

    public partial class DataGridRowCollection : ReadOnlyCollection<DataGridRow>
    {
        internal DataGridRowCollection()
            : base(new List<DataGridRow>())
        {
        }

        internal void Reset(IEnumerable<DataGridRow> rows)
        {
            Items.Clear();
            foreach (var row in rows)
                Items.Add(row);
        }
    }

    /// <summary>A cell: its row and column; Value is the row's item.</summary>
    public partial class DataGridCell
    {
        internal DataGridCell(DataGridRow row, DataGridColumn column)
        {
            Row = row;
            Column = column;
            Presenter = new DataGridCellPresenter(this) { DataContext = row.DataItem };
        }

        public DataGridRow Row { get; }
        public DataGridColumn Column { get; }
        public object Value => Row.DataItem;
        public DataGridCellPresenter Presenter { get; }
    }

    /// <summary>The element that shows a cell; a cell template's content sits directly in it.</summary>
    public partial class DataGridCellPresenter : ContentControl
    {
        internal DataGridCellPresenter(DataGridCell cell)
        {
            Cell = cell;
        }

        public DataGridCell Cell { get; }
    }

    /// <summary>A block of selected rows.</summary>
    public partial class DataGridCellsRange
    {
        internal DataGridCellsRange(IList<DataGridRow> rows)
        {
            Rows = new ReadOnlyCollection<DataGridRow>(rows);
        }

        public ReadOnlyCollection<DataGridRow> Rows { get; }
    }

    /// <summary>The selected rows of a grid; every change raises the grid's SelectionChanged.</summary>
    public partial class DataGridSelection
    {
        private readonly C1DataGrid _grid;
        private readonly List<DataGridRow> _rows = new List<DataGridRow>();

        internal DataGridSelection(C1DataGrid grid)
        {
            _grid = grid;
        }

        public IList<DataGridRow> SelectedRows => _rows.AsReadOnly();

        /// <summary>Selects the rows from one row to another, both included; in single-row mode
        /// only the last of them.</summary>
        public void Add(DataGridRow from, DataGridRow to)
        {
            if (_grid.SelectionMode == DataGridSelectionMode.None)
                return;
            int first = Math.Min(from.Index, to.Index), last = Math.Max(from.Index, to.Index);
            bool single = _grid.SelectionMode == DataGridSelectionMode.SingleRow;
            var target = _grid.Rows.Skip(single ? last : first).Take(single ? 1 : last - first + 1).ToList();
            var removed = single ? _rows.Except(target).ToList() : new List<DataGridRow>();
            var added = target.Except(_rows).ToList();
            _rows.RemoveAll(removed.Contains);
            _rows.AddRange(added);
            if (added.Count > 0 || removed.Count > 0)
                _grid.OnSelectionChanged(added, removed);
        }

        public void Clear()
        {
            if (_rows.Count == 0)
                return;
            var removed = _rows.ToList();
            _rows.Clear();
            _grid.OnSelectionChanged(new List<DataGridRow>(), removed);
        }
    }

    public partial class DataGridSelectionChangedEventArgs : EventArgs
    {
        public DataGridSelectionChangedEventArgs(IList<DataGridCellsRange> addedRanges, IList<DataGridCellsRange> removedRanges)
        {
            AddedRanges = addedRanges;
            RemovedRanges = removedRanges;
        }

        public IList<DataGridCellsRange> AddedRanges { get; }
        public IList<DataGridCellsRange> RemovedRanges { get; }
    }

    public partial class DataGridRowEventArgs : EventArgs
    {
        public DataGridRowEventArgs(DataGridRow row)
        {
            Row = row;
        }

        public DataGridRow Row { get; }
    }

    public partial class DataGridColumnEventArgs : EventArgs
    {
        public DataGridColumnEventArgs(DataGridColumn column)
        {
            Column = column;
        }

        public DataGridColumn Column { get; }
    }
}
