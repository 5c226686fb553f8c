using System.Collections.ObjectModel;
using System.Collections.Specialized;
using C1.WPF.DataGrid;

namespace Prilelia.Excelerator.UI.UserControls
{
    /// <summary>
    /// Keeps a grid's columns the same as a view model's column collection.
    /// </summary>
    public static class C1DataGridColumnsBehavior
    {
        public static void SetBindableColumns(C1DataGrid grid, ObservableCollection<DataGridColumn> columns)
        {
            void Refresh()
            {
                grid.Columns.Clear();
                foreach (var column in columns)
                {
                    grid.Columns.Add(column);
                }
            }

            Refresh();
            columns.CollectionChanged += (_, __) => Refresh();
        }
    }
}
