using System.Windows.Controls;
using System.Windows.Data;

namespace Prilelia.Excelerator.UI.UserControls
{
    /// <summary>
    /// The messages of a validation view model's StatusList, one a line.
    /// </summary>
    public class StatusListControl : ItemsControl
    {
        public StatusListControl()
        {
            DisplayMemberPath = "Text";
            SetBinding(ItemsSourceProperty, new Binding("StatusList"));
        }
    }
}
