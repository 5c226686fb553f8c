using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using Prilelia.Wpf.ViewModels;

namespace Prilelia.Wpf
{
    /// <summary>
    /// Dialog that lists result rows (ResultsListViewModel) in a read-only grid under the header;
    /// the columns follow the view model the dialog is shown with.
    /// </summary>
    public class ResultsListDialog : PrileliaDialog
    {
        protected override FrameworkElement CreateDialogueContent()
        {
            var grid = new DataGrid { AutoGenerateColumns = false, IsReadOnly = true, Margin = new Thickness(0, 10, 0, 0) };
            grid.DataContextChanged += (_, e) =>
            {
                grid.Columns.Clear();
                if (!(e.NewValue is ResultsListViewModel results))
                {
                    return;
                }
                for (var i = 0; i < results.ColumnHeadings.Count; i++)
                {
                    grid.Columns.Add(new DataGridTextColumn { Header = results.ColumnHeadings[i], Binding = new Binding("[" + i + "]") });
                }
                grid.ItemsSource = results.ResultsList.Select(x => x as IList<string> ?? new List<string> { x?.ToString() }).ToList();
            };
            return grid;
        }
    }
}
