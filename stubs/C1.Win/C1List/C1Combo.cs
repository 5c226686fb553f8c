// Stand-in for ComponentOne's C1.Win.C1List.C1Combo (not to be had): a framework ComboBox whose
// drop-down shows several columns. Rows come from DataSource (one column per property) or from
// AddItem ("code;description"); Text is the display column of the chosen row.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1List
{
    public partial class C1Combo : ComboBox, ISupportInitialize, IColumnOwner
    {
        private readonly C1DataColumnCollection _columns;
        private object _dataSource;
        private bool _autoDropDown;

        public C1Combo()
        {
            _columns = new C1DataColumnCollection(this);
            DrawMode = DrawMode.OwnerDrawFixed;
        }

        public C1DataColumnCollection Columns => _columns;

        public DataModeEnum DataMode { get; set; }

        public char AddItemSeparator { get; set; } = ';';

        /// <summary>A list, DataTable or other list source; its items become the rows.</summary>
        public new object DataSource
        {
            get { return _dataSource; }
            set
            {
                _dataSource = value;
                DataMode = DataModeEnum.Normal;
                BeginUpdate();
                Items.Clear();
                _columns.Clear();
                ListRows.ColumnsFor(value, _columns);
                foreach (var item in ListRows.Items(value))
                    Items.Add(item);
                EndUpdate();
            }
        }

        public void AddItem(string item)
        {
            var row = new ItemRow(item, AddItemSeparator);
            ListRows.Widen(_columns, row);
            Items.Add(row);
        }

        public void ClearItems()
        {
            Items.Clear();
        }

        public bool ColumnHeaders { get; set; } = true;

        /// <summary>Default width of each drop-down column; 0 shares the drop-down width.</summary>
        public int ColumnWidth { get; set; }

        public bool AutoCompletion
        {
            get { return AutoCompleteMode != AutoCompleteMode.None; }
            set
            {
                AutoCompleteSource = AutoCompleteSource.ListItems;
                AutoCompleteMode = value ? AutoCompleteMode.Append : AutoCompleteMode.None;
            }
        }

        /// <summary>Opens the list as soon as the user types.</summary>
        public bool AutoDropDown
        {
            get { return _autoDropDown; }
            set { _autoDropDown = value; }
        }

        public CharacterCasing CharacterCasing { get; set; } = CharacterCasing.Normal;

        public string Caption { get; set; } = string.Empty;
        public int CaptionHeight { get; set; }
        public int ColumnCaptionHeight { get; set; }
        public int ColumnFooterHeight { get; set; }
        public int ContentHeight { get; set; }
        public int EditorHeight { get; set; }
        public Color DeadAreaBackColor { get; set; }
        public Color RowSubDividerColor { get; set; }
        public GridLines RowDivider { get; } = new GridLines();
        /// <summary>
        /// Only stored; nothing in this stub reads it, unlike C1Combo, whose incremental search
        /// uses it as the pause in milliseconds after which typed keys start a new match.
        /// </summary>
        public long MatchEntryTimeout { get; set; } = 2000;
        public string PropBag { get; set; }
        public List<Image> Images { get; } = new List<Image>();

        /// <summary>
        /// These styles are kept but never applied, since OnDrawItem uses only Font, ForeColor and
        /// system colors, unlike C1Combo, which draws its rows, headings and caption with them.
        /// </summary>
        public Style CaptionStyle { get; set; } = new Style();
        public Style EvenRowStyle { get; set; } = new Style();
        public Style OddRowStyle { get; set; } = new Style();
        public Style FooterStyle { get; set; } = new Style();
        public Style HeadingStyle { get; set; } = new Style();
        public Style HighLightRowStyle { get; set; } = new Style();
        public Style SelectedStyle { get; set; } = new Style();
        public Style Style { get; set; } = new Style();

        public Color EditorBackColor { get { return BackColor; } set { BackColor = value; } }
        public Color EditorForeColor { get { return ForeColor; } set { ForeColor = value; } }
        public Font EditorFont { get { return Font; } set { Font = value; } }
        public Cursor MouseCursor { get { return Cursor; } set { Cursor = value; } }

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }

        /// <summary>The chosen row, or the row whose display text equals Text.</summary>
        private int CurrentRow => SelectedIndex >= 0 ? SelectedIndex : FindStringExact(Text);

        object IColumnOwner.GetColumnValue(C1DataColumn column)
        {
            int row = CurrentRow;
            return row < 0 ? string.Empty : ListRows.Cell(Items[row], _columns, _columns.IndexOf(column));
        }

        void IColumnOwner.OnColumnsChanged()
        {
            Invalidate();
        }

        private int ColumnPixels(int index)
        {
            if (_columns[index].DataWidth > 0)
                return _columns[index].DataWidth;
            if (ColumnWidth > 0)
                return ColumnWidth;
            return Math.Max(DropDownWidth, Width) / _columns.Count;
        }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            e.DrawBackground();
            if (e.Index >= 0 && e.Index < Items.Count)
            {
                var item = Items[e.Index];
                var color = (e.State & DrawItemState.Selected) != 0 ? SystemColors.HighlightText : ForeColor;
                const TextFormatFlags flags = TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis | TextFormatFlags.NoPrefix;
                if ((e.State & DrawItemState.ComboBoxEdit) != 0 || _columns.Count < 2)
                {
                    TextRenderer.DrawText(e.Graphics, GetItemText(item), Font, e.Bounds, color, flags);
                }
                else
                {
                    int x = e.Bounds.X;
                    for (int i = 0; i < _columns.Count; i++)
                    {
                        int width = ColumnPixels(i);
                        var cell = new Rectangle(x, e.Bounds.Y, width, e.Bounds.Height);
                        TextRenderer.DrawText(e.Graphics, Convert.ToString(ListRows.Cell(item, _columns, i)), Font, cell, color, flags);
                        x += width;
                    }
                }
            }
            e.DrawFocusRectangle();
            base.OnDrawItem(e);
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            if (CharacterCasing == CharacterCasing.Upper)
                e.KeyChar = char.ToUpper(e.KeyChar);
            else if (CharacterCasing == CharacterCasing.Lower)
                e.KeyChar = char.ToLower(e.KeyChar);
            if (_autoDropDown && !char.IsControl(e.KeyChar) && !DroppedDown && Items.Count > 0)
                DroppedDown = true;
            base.OnKeyPress(e);
        }
    }
}
