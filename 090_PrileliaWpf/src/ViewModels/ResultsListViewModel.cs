using System.Collections.Generic;
using System.Collections.ObjectModel;
using Prilelia.Wpf.Enums;

namespace Prilelia.Wpf.ViewModels
{
    /// <summary>
    /// A list of result rows under a header: each row is a list of strings in the order of
    /// ColumnHeadings.
    /// </summary>
    public class ResultsListViewModel : PrileliaDialogViewModel
    {
        public ResultsListViewModel()
        {
            Caption = "Results";
            Buttons = MessageBoxWindowButtons.OK;
        }

        public ObservableCollection<object> ResultsList { get; set; } = new ObservableCollection<object>();

        public List<string> ColumnHeadings { get; set; } = new List<string>();
    }
}
