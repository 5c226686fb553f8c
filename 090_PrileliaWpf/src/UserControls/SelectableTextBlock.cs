using System.Windows;
using System.Windows.Controls;

namespace Prilelia.Wpf.UserControls
{
    /// <summary>
    /// Text block whose text the user can copy through its context menu.
    /// </summary>
    public class SelectableTextBlock : TextBlock
    {
        public SelectableTextBlock()
        {
            var copy = new MenuItem() { Header = "Copy" };
            copy.Click += (_, __) => Clipboard.SetText(Text ?? string.Empty);
            ContextMenu = new ContextMenu();
            ContextMenu.Items.Add(copy);
        }
    }
}
