// Stand-in for ComponentOne's C1.Win.C1TrueDBGrid.C1TrueDBGrid (not to be had): a read-only
// framework DataGridView. Rows are added as separated text (AddRow) into a DataTable, which is the
// grid's DataSource, or come from an assigned DataSource; column footers are drawn under the rows.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1TrueDBGrid
{
    public partial class C1TrueDBGrid : DataGridView
    {
        private readonly C1DataColumnCollection _columns;
        private DataTable _table = new DataTable();
        private object _dataSource;
        private bool _suspended;
        private bool _columnFooters;
        private bool _binding;

        public C1TrueDBGrid()
        {
            _columns = new C1DataColumnCollection(this);
            PrintInfo = new PrintInfo(this);
            ReadOnly = true;
            AllowUserToAddRows = false;
            AllowUserToDeleteRows = false;
            AutoGenerateColumns = false;
            RowHeadersVisible = false;
            SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            BackgroundColor = SystemColors.Window;
        }

        public event EventHandler<ColEventArgs> HeadClick;

        /// <summary>
        /// Declared but never raised in this stub, unlike C1TrueDBGrid, which raises it when a
        /// column is dragged into or within its grouping area.
        /// </summary>
        public event EventHandler<GroupColMoveEventArgs> GroupColMove;

        public new C1DataColumnCollection Columns => _columns;

        public char AddItemSeparator { get; set; } = ';';

        /// <summary>The assigned source, or else the table that AddRow fills.</summary>
        public new object DataSource
        {
            get { return _dataSource ?? _table; }
            set
            {
                _dataSource = value;
                _binding = true;
                _columns.Clear();
                if (value != null)
                    foreach (PropertyDescriptor property in ListBindingHelper.GetListItemProperties(value))
                        _columns.Add(new C1DataColumn { DataField = property.Name, Caption = property.Name });
                _binding = false;
                OnColumnsChanged();
            }
        }

        /// <summary>Binds the grid afresh to an empty table of its current columns.</summary>
        public void SetDataBinding()
        {
            _dataSource = null;
            _table = new DataTable();
            OnColumnsChanged();
        }

        /// <summary>Rows added while suspended are shown on ResumeBinding.</summary>
        public void SuspendBinding()
        {
            _suspended = true;
        }

        public void ResumeBinding()
        {
            _suspended = false;
            FillRows();
        }

        /// <summary>Adds a row whose fields, split at AddItemSeparator, fill the columns in order.</summary>
        public void AddRow(string text)
        {
            var fields = (text ?? string.Empty).Split(AddItemSeparator);
            var row = _table.NewRow();
            for (int i = 0; i < _table.Columns.Count && i < fields.Length; i++)
                row[i] = fields[i];
            _table.Rows.Add(row);
            if (!_suspended)
                Rows.Add(row.ItemArray);
        }

        public bool ColumnFooters
        {
            get { return _columnFooters; }
            set { _columnFooters = value; Invalidate(); }
        }

        public new MultiSelectEnum MultiSelect
        {
            get { return base.MultiSelect ? MultiSelectEnum.Simple : MultiSelectEnum.None; }
            set { base.MultiSelect = value != MultiSelectEnum.None; }
        }

        /// <summary>
        /// DataView and GroupByCaption are only stored, and the grid always shows flat rows, unlike
        /// C1TrueDBGrid, which switches to its group-by or hierarchical views when DataView
        /// changes.
        /// </summary>
        public DataViewEnum DataView { get; set; }
        public string GroupByCaption { get; set; } = string.Empty;
        public string PropBag { get; set; }
        public List<Image> Images { get; } = new List<Image>();
        public PreviewInfo PreviewInfo { get; } = new PreviewInfo();
        public PrintInfo PrintInfo { get; }

        internal object GetColumnValue(C1DataColumn column)
        {
            int row = CurrentCell != null ? CurrentCell.RowIndex : SelectedRows.Count > 0 ? SelectedRows[0].Index : -1;
            int index = _columns.IndexOf(column);
            if (row < 0 || index < 0 || index >= base.Columns.Count)
                return string.Empty;
            return Rows[row].Cells[index].Value ?? string.Empty;
        }

        /// <summary>Rebuilds the grid's columns; columns of added rows are named by position, and
        /// the table keeps one column for each.</summary>
        internal void OnColumnsChanged()
        {
            if (_binding)
                return;
            for (int i = 0; i < _columns.Count; i++)
            {
                if (_columns[i].AutoField || string.IsNullOrEmpty(_columns[i].DataField))
                {
                    _columns[i].AutoField = true;
                    _columns[i].DataField = "Column" + i;
                }
            }
            if (_dataSource == null)
            {
                while (_table.Columns.Count > _columns.Count)
                    _table.Columns.RemoveAt(_table.Columns.Count - 1);
                while (_table.Columns.Count < _columns.Count)
                    _table.Columns.Add("Column" + _table.Columns.Count, typeof(string));
            }
            base.Columns.Clear();
            foreach (var column in _columns)
                base.Columns.Add(new DataGridViewTextBoxColumn { HeaderText = column.Caption, SortMode = DataGridViewColumnSortMode.NotSortable });
            FillRows();
        }

        private void FillRows()
        {
            Rows.Clear();
            if (_suspended || base.Columns.Count == 0)
                return;
            if (_dataSource == null)
            {
                foreach (DataRow row in _table.Rows)
                    Rows.Add(row.ItemArray);
                return;
            }
            var properties = ListBindingHelper.GetListItemProperties(_dataSource);
            if (ListBindingHelper.GetList(_dataSource) is System.Collections.IEnumerable items)
            {
                foreach (var item in items)
                {
                    var values = new object[_columns.Count];
                    for (int i = 0; i < values.Length; i++)
                        values[i] = properties.Find(_columns[i].DataField, true)?.GetValue(item);
                    Rows.Add(values);
                }
            }
        }

        protected override void OnColumnHeaderMouseClick(DataGridViewCellMouseEventArgs e)
        {
            base.OnColumnHeaderMouseClick(e);
            HeadClick?.Invoke(this, new ColEventArgs(e.ColumnIndex));
        }

        /// <summary>Draws the footer texts in a band at the foot of the grid.</summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (!_columnFooters)
                return;
            int height = ColumnHeadersHeight;
            int bottom = ClientSize.Height - (HorizontalScrollBar.Visible ? HorizontalScrollBar.Height : 0);
            var band = new Rectangle(1, bottom - height - 1, ClientSize.Width - 2, height);
            e.Graphics.FillRectangle(SystemBrushes.Control, band);
            e.Graphics.DrawLine(SystemPens.ControlDark, band.Left, band.Top, band.Right, band.Top);
            for (int i = 0; i < _columns.Count && i < base.Columns.Count; i++)
            {
                var cell = GetColumnDisplayRectangle(i, false);
                if (cell.Width == 0 || _columns[i].FooterText.Length == 0)
                    continue;
                var footer = new Rectangle(cell.X, band.Y, cell.Width - 2, height);
                TextRenderer.DrawText(e.Graphics, _columns[i].FooterText, Font, footer, ForeColor,
                    TextFormatFlags.Right | TextFormatFlags.VerticalCenter | TextFormatFlags.NoPrefix);
            }
        }
    }
}
