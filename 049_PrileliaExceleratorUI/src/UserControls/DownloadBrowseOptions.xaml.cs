/*
 * Loads the control's XAML layout and adds no behaviour of its own.
 */
using System.Windows.Controls;

namespace Prilelia.Excelerator.UI.UserControls
{
    public partial class DownloadBrowseOptions : UserControl
    {
        public DownloadBrowseOptions()
        {
            InitializeComponent();
        }
    }
}
