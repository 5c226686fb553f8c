// Stand-in for ComponentOne C1.Win.C1List (not to be had): the enums, styles, columns and row
// handling shared by C1List and C1Combo. Own code, written from the program's calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;

namespace C1.Win.C1List
{
    /// <summary>Normal: rows come from DataSource. AddItem: rows are added as separated text.</summary>
    public enum DataModeEnum { Normal, AddItem }

    public enum MatchEntryEnum { None, Standard, Extended }

    /// <summary>Kept as set; typed search always matches the display column.</summary>
    public enum MatchColEnum { DisplayMember }

    public enum LineStyleEnum { None, Single, Double }

    /// <summary>Look of a part of the list; the designer only creates and assigns these.</summary>
    public partial class Style
    {
    }

    public partial class GridLines
    {
        public Color Color { get; set; } = Color.DarkGray;
        public LineStyleEnum Style { get; set; } = LineStyleEnum.Single;
    }

    public partial class PreviewInfo
    {
        public Point Location { get; set; }
        public Size Size { get; set; }
        public double ZoomFactor { get; set; } = 100;
    }

    public partial class PrintInfo
    {
        public PageSettings PageSettings { get; set; }
    }

    /// <summary>A column of a list or combo: DataField names the bound property, Value is the
    /// column's value in the current row ("" when there is none).</summary>
    public partial class C1DataColumn
    {
        private string _caption = string.Empty;
        internal IColumnOwner Owner;

        public string Caption
        {
            get { return _caption; }
            set { _caption = value ?? string.Empty; Owner?.OnColumnsChanged(); }
        }

        public string DataField { get; set; } = string.Empty;

        /// <summary>Width in pixels of the column in the list; 0 leaves the control's default.</summary>
        public int DataWidth { get; set; }

        public object Value => Owner == null ? string.Empty : Owner.GetColumnValue(this);
    }

    internal interface IColumnOwner
    {
        void OnColumnsChanged();
        object GetColumnValue(C1DataColumn column);
    }

    public partial class C1DataColumnCollection : Collection<C1DataColumn>
    {
        private readonly IColumnOwner _owner;

        internal C1DataColumnCollection(IColumnOwner owner)
        {
            _owner = owner;
        }

        public C1DataColumn this[string dataField]
        {
            get
            {
                foreach (var column in this)
                    if (string.Equals(column.DataField, dataField, StringComparison.OrdinalIgnoreCase) ||
                        string.Equals(column.Caption, dataField, StringComparison.OrdinalIgnoreCase))
                        return column;
                return null;
            }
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

    /// <summary>A row added in AddItem mode: the text split at the separator. It shows as its
    /// first field.</summary>
    internal sealed class ItemRow
    {
        public readonly string[] Values;

        public ItemRow(string text, char separator)
        {
            Values = (text ?? string.Empty).Split(separator);
        }

        public override string ToString() => Values[0];
    }

    /// <summary>Rows and columns as both controls hold them.</summary>
    internal static class ListRows
    {
        /// <summary>The items of a data source (a DataTable gives its rows' views).</summary>
        public static List<object> Items(object dataSource)
        {
            var items = new List<object>();
            if (dataSource != null && ListBindingHelper.GetList(dataSource) is IEnumerable list)
                foreach (var item in list)
                    items.Add(item);
            return items;
        }

        /// <summary>One column per property of the source's items.</summary>
        public static void ColumnsFor(object dataSource, C1DataColumnCollection columns)
        {
            if (dataSource == null)
                return;
            foreach (PropertyDescriptor property in ListBindingHelper.GetListItemProperties(dataSource))
                columns.Add(new C1DataColumn { DataField = property.Name, Caption = property.Name });
        }

        /// <summary>Adds columns until there is one for every field of an added row.</summary>
        public static void Widen(C1DataColumnCollection columns, ItemRow row)
        {
            while (columns.Count < row.Values.Length)
                columns.Add(new C1DataColumn());
        }

        public static object Cell(object row, C1DataColumnCollection columns, int index)
        {
            if (row == null || index < 0)
                return string.Empty;
            if (row is ItemRow itemRow)
                return index < itemRow.Values.Length ? itemRow.Values[index] : string.Empty;
            var field = columns[index].DataField;
            var property = string.IsNullOrEmpty(field) ? null : TypeDescriptor.GetProperties(row).Find(field, true);
            return property?.GetValue(row) ?? string.Empty;
        }
    }
}
