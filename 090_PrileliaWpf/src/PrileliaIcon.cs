using System.Windows;
using System.Windows.Controls;

namespace Prilelia.Wpf
{
    /// <summary>
    /// The product icon at the left of a form's caption. The icon image is not in the tree, so it
    /// is a blank square of the icon's size.
    /// </summary>
    public class PrileliaIcon : Image
    {
        public PrileliaIcon()
        {
            Width = 16;
            Height = 16;
            Margin = new Thickness(6, 0, 0, 0);
            VerticalAlignment = VerticalAlignment.Center;
        }
    }
}
