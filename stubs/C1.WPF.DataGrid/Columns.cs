// Stand-in for ComponentOne's C1.WPF.DataGrid columns (not to be had): what a column shows (a
// binding or a cell template), its header, width and order. Only compiled here: WPF does not run
// under Mono. Own code, written from the program's calls.
using System.Collections.ObjectModel;
using System.Reflection;
using System.Windows;
using System.Windows.Data;

namespace C1.WPF.DataGrid
{
    public abstract partial class DataGridColumn : DependencyObject
    {
        private string _name;

        public object Header { get; set; }
        public DataGridLength Width { get; set; } = DataGridLength.Auto;
        public int DisplayIndex { get; set; } = -1;
        public string SortMemberPath { get; set; }
        public string FilterMemberPath { get; set; }
        public bool CanUserSort { get; set; } = true;
        public bool CanUserFilter { get; set; } = true;
        public bool IsReadOnly { get; set; }
        public HorizontalAlignment HorizontalAlignment { get; set; }
        public Visibility Visibility { get; set; }
        public object Tag { get; set; }

        /// <summary>The name given, or else the path the column shows.</summary>
        public string Name
        {
            get { return _name ?? (this as DataGridBoundColumn)?.Binding?.Path?.Path; }
            set { _name = value; }
        }
    }

    /// <summary>A column that shows the value its Binding reads from the row's item.</summary>
    public abstract partial class DataGridBoundColumn : DataGridColumn
    {
        public Binding Binding { get; set; }

        /// <summary>.NET format string for the value, e.g. "d" or "0.00".</summary>
        public string Format { get; set; }
    }

    public partial class DataGridTextColumn : DataGridBoundColumn
    {
        public DataGridTextColumn()
        {
        }

        /// <summary>A column for one property of the items: bound, sorted, filtered and headed by
        /// its name.</summary>
        public DataGridTextColumn(PropertyInfo property)
        {
            Binding = new Binding(property.Name);
            SortMemberPath = property.Name;
            FilterMemberPath = property.Name;
            Header = property.Name;
        }
    }

    public partial class DataGridNumericColumn : DataGridBoundColumn
    {
    }

    public partial class DataGridDateTimeColumn : DataGridBoundColumn
    {
    }

    public partial class DataGridCheckBoxColumn : DataGridBoundColumn
    {
    }

    public partial class DataGridTemplateColumn : DataGridColumn
    {
        public DataTemplate CellTemplate { get; set; }
    }

    /// <summary>The grid's columns; a column added without a DisplayIndex is shown where it is
    /// added.</summary>
    public partial class DataGridColumnCollection : ObservableCollection<DataGridColumn>
    {
        protected override void InsertItem(int index, DataGridColumn item)
        {
            if (item.DisplayIndex < 0)
                item.DisplayIndex = index;
            base.InsertItem(index, item);
        }
    }
}
