// Stand-in for ComponentOne C1.Win.C1TrueDBGrid (not to be had): enums, styles, columns and event
// arguments of the grid. Own code, written from the program's calls.
using System;
using System.Collections.ObjectModel;
using System.Drawing;

namespace C1.Win.C1TrueDBGrid
{
    public enum DataViewEnum { Normal, GroupBy }

    public enum MultiSelectEnum { None, Simple, Extended }

    public partial class Style
    {
        public Font Font { get; set; }
    }

    public partial class PreviewInfo
    {
        public Point Location { get; set; }
        public Size Size { get; set; }
        public double ZoomFactor { get; set; } = 100;
    }

    /// <summary>A grid column. Rows added as text fill the columns in order; such a column's
    /// DataField is "Column" and its position ("Column0", "Column1" ...), the name of its column in
    /// the grid's DataSource table. Value is the column's value in the current row.</summary>
    public partial class C1DataColumn
    {
        private string _caption = string.Empty;
        private string _footerText = string.Empty;
        internal C1TrueDBGrid Owner;
        internal bool AutoField;

        public string Caption
        {
            get { return _caption; }
            set { _caption = value ?? string.Empty; Owner?.OnColumnsChanged(); }
        }

        public string DataField { get; set; } = string.Empty;

        public object Tag { get; set; }

        public string NumberFormat { get; set; } = string.Empty;

        /// <summary>Shown under the column when the grid's ColumnFooters is on.</summary>
        public string FooterText
        {
            get { return _footerText; }
            set { _footerText = value ?? string.Empty; Owner?.Invalidate(); }
        }

        public object Value => Owner == null ? string.Empty : Owner.GetColumnValue(this);
    }

    public partial class C1DataColumnCollection : Collection<C1DataColumn>
    {
        private readonly C1TrueDBGrid _owner;

        internal C1DataColumnCollection(C1TrueDBGrid owner)
        {
            _owner = owner;
        }

        protected override void InsertItem(int index, C1DataColumn item)
        {
            item.Owner = _owner;
            base.InsertItem(index, item);
            _owner.OnColumnsChanged();
        }

        protected override void SetItem(int index, C1DataColumn item)
        {
            item.Owner = _owner;
            base.SetItem(index, item);
            _owner.OnColumnsChanged();
        }

        protected override void RemoveItem(int index)
        {
            this[index].Owner = null;
            base.RemoveItem(index);
            _owner.OnColumnsChanged();
        }

        protected override void ClearItems()
        {
            foreach (var column in this)
                column.Owner = null;
            base.ClearItems();
            _owner.OnColumnsChanged();
        }
    }

    public class ColEventArgs : EventArgs
    {
        public ColEventArgs(int colIndex)
        {
            ColIndex = colIndex;
        }

        public int ColIndex { get; }
    }

    /// <summary>Argument of GroupColMove, which this grid (it has no grouping area) never raises.</summary>
    public class GroupColMoveEventArgs : EventArgs
    {
    }
}
