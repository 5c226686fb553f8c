// Stand-in for ComponentOne's C1.Win.C1List.C1List (not to be had): a read-only, one-row-at-a-time
// framework DataGridView. Rows come from DataSource (one column per property, in the source's
// order, so row N is item N) or from AddItem ("code;description").
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1List
{
    public partial class C1List : DataGridView, IColumnOwner
    {
        private readonly C1DataColumnCollection _columns;
        private readonly List<object> _rows = new List<object>();
        private object _dataSource;
        private string _typed = string.Empty;
        private DateTime _lastKey;
        private bool _binding;

        public C1List()
        {
            _columns = new C1DataColumnCollection(this);
            ReadOnly = true;
            AllowUserToAddRows = false;
            AllowUserToDeleteRows = false;
            AllowUserToResizeRows = false;
            AutoGenerateColumns = false;
            RowHeadersVisible = false;
            MultiSelect = false;
            SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            BackgroundColor = SystemColors.Window;
        }

        public new C1DataColumnCollection Columns => _columns;

        public DataModeEnum DataMode { get; set; }

        public char AddItemSeparator { get; set; } = ';';

        public new object DataSource
        {
            get { return _dataSource; }
            set
            {
                _dataSource = value;
                DataMode = DataModeEnum.Normal;
                _rows.Clear();
                _rows.AddRange(ListRows.Items(value));
                _binding = true;
                _columns.Clear();
                ListRows.ColumnsFor(value, _columns);
                _binding = false;
                ((IColumnOwner)this).OnColumnsChanged();
            }
        }

        public void AddItem(string item)
        {
            var row = new ItemRow(item, AddItemSeparator);
            _rows.Add(row);
            if (_columns.Count < row.Values.Length)
                ListRows.Widen(_columns, row);
            else
                AddGridRow(row);
        }

        public void ClearItems()
        {
            _rows.Clear();
            Rows.Clear();
        }

        public bool ColumnHeaders
        {
            get { return ColumnHeadersVisible; }
            set { ColumnHeadersVisible = value; }
        }

        /// <summary>The selected row, -1 when none is selected.</summary>
        public int SelectedIndex
        {
            get { return SelectedRows.Count > 0 ? SelectedRows[0].Index : -1; }
            set
            {
                if (value < 0 || value >= Rows.Count)
                {
                    ClearSelection();
                    return;
                }
                CurrentCell = Rows[value].Cells[0];
                Rows[value].Selected = true;
            }
        }

        /// <summary>The display (first) column's text in the selected row.</summary>
        public string SelectedText
        {
            get
            {
                int row = SelectedIndex;
                return row < 0 ? string.Empty : Convert.ToString(ListRows.Cell(_rows[row], _columns, 0));
            }
        }

        /// <summary>The first row whose display (first) column text is the given text, ignoring case; -1 when none is.</summary>
        public int FindStringExact(string text)
        {
            for (int i = 0; i < _rows.Count; i++)
            {
                if (string.Equals(Convert.ToString(ListRows.Cell(_rows[i], _columns, 0)), text, StringComparison.CurrentCultureIgnoreCase))
                    return i;
            }
            return -1;
        }

        /// <summary>Row height; never less than the text of the list's font needs.</summary>
        public int ItemHeight
        {
            get { return RowTemplate.Height; }
            set
            {
                value = Math.Max(value, Font.Height + 6);
                RowTemplate.Height = value;
                foreach (DataGridViewRow row in Rows)
                    row.Height = value;
            }
        }

        public Color DeadAreaBackColor
        {
            get { return BackgroundColor; }
            set { BackgroundColor = value; }
        }

        /// <summary>
        /// Caption and the heights below are only stored and no caption bar is drawn, unlike
        /// C1List, which shows the caption above its rows.
        /// </summary>
        public string Caption { get; set; } = string.Empty;
        public int CaptionHeight { get; set; }
        public int ColumnCaptionHeight { get; set; }
        public int ColumnFooterHeight { get; set; }
        public Color RowSubDividerColor { get; set; }
        public GridLines RowDivider { get; } = new GridLines();
        /// <summary>
        /// Ignored here, because OnKeyPress always searches the first column, while C1List uses
        /// this to choose the column that typed text is matched against.
        /// </summary>
        public MatchColEnum MatchCol { get; set; }
        public MatchEntryEnum MatchEntry { get; set; } = MatchEntryEnum.Standard;
        public long MatchEntryTimeout { get; set; } = 2000;
        public bool ShowHeaderCheckBox { get; set; }
        public string PropBag { get; set; }
        public List<Image> Images { get; } = new List<Image>();
        /// <summary>
        /// Kept so the designer can set them, but this stub neither prints nor previews, which
        /// C1List does through these objects.
        /// </summary>
        public PreviewInfo PreviewInfo { get; } = new PreviewInfo();
        public PrintInfo PrintInfo { get; } = new PrintInfo();

        object IColumnOwner.GetColumnValue(C1DataColumn column)
        {
            int row = SelectedIndex;
            return row < 0 ? string.Empty : ListRows.Cell(_rows[row], _columns, _columns.IndexOf(column));
        }

        /// <summary>Rebuilds the grid's columns from Columns and refills the rows.</summary>
        void IColumnOwner.OnColumnsChanged()
        {
            if (_binding)
                return;
            base.Columns.Clear();
            foreach (var column in _columns)
            {
                var gridColumn = new DataGridViewTextBoxColumn
                {
                    HeaderText = column.Caption,
                    SortMode = DataGridViewColumnSortMode.NotSortable
                };
                if (column.DataWidth > 0)
                {
                    gridColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.None;
                    gridColumn.Width = column.DataWidth;
                }
                base.Columns.Add(gridColumn);
            }
            foreach (var row in _rows)
                AddGridRow(row);
            ClearSelection();
        }

        private void AddGridRow(object row)
        {
            if (_columns.Count == 0)
                return;
            var values = new object[_columns.Count];
            for (int i = 0; i < values.Length; i++)
                values[i] = ListRows.Cell(row, _columns, i);
            Rows.Add(values);
        }

        /// <summary>Enter is passed to KeyDown (the grid would otherwise move down a row).</summary>
        protected override bool ProcessDialogKey(Keys keyData)
        {
            if ((keyData & Keys.KeyCode) == Keys.Enter)
            {
                OnKeyDown(new KeyEventArgs(keyData));
                return true;
            }
            return base.ProcessDialogKey(keyData);
        }

        /// <summary>Typing selects the first row whose display text starts with what was typed;
        /// Extended keeps adding keys typed within MatchEntryTimeout.</summary>
        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            if (MatchEntry == MatchEntryEnum.None || char.IsControl(e.KeyChar))
                return;
            var now = DateTime.Now;
            if (MatchEntry == MatchEntryEnum.Standard || (now - _lastKey).TotalMilliseconds > MatchEntryTimeout)
                _typed = string.Empty;
            _lastKey = now;
            _typed += e.KeyChar;
            for (int i = 0; i < _rows.Count; i++)
            {
                if (Convert.ToString(ListRows.Cell(_rows[i], _columns, 0)).StartsWith(_typed, StringComparison.CurrentCultureIgnoreCase))
                {
                    SelectedIndex = i;
                    e.Handled = true;
                    return;
                }
            }
        }
    }
}
