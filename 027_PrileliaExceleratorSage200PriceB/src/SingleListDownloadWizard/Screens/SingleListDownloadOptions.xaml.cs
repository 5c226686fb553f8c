/*
 * Code-behind for a WPF user control that only loads its layout from the matching XAML.
 */
using System.Windows.Controls;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI.SingleListDownloadWizard.Screens
{
    /// <summary>
    /// Interaction logic for SingleListDownloadOptions.xaml
    /// </summary>
    public partial class SingleListDownloadOptions : UserControl
    {
        public SingleListDownloadOptions()
        {
            // The generated InitializeComponent builds the control's content, and removing it
            // would leave the control blank.
            InitializeComponent();
        }
    }
}
