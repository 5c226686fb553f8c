using System.Windows.Controls;

namespace Prilelia.Excelerator.UI.UserControls
{
    /// <summary>
    /// The text box above the range designer's tree.
    /// </summary>
    public class SearchTextBox : TextBox
    {
        public SearchTextBoxMode SearchMode { get; set; } = SearchTextBoxMode.Instant;
    }
}
