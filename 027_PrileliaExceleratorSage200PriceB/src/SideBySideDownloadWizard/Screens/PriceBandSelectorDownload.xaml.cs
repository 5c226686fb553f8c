/*
 * Code-behind for a WPF user control that only builds its layout from the matching XAML.
 */
using System.Windows.Controls;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI.SideBySideDownloadWizard.Screens
{
    /// <summary>
    /// Interaction logic for PriceBandSelectorDownload.xaml
    /// </summary>
    public partial class PriceBandSelectorDownload : UserControl
    {
        public PriceBandSelectorDownload()
        {
            // The generated InitializeComponent loads the XAML content, and the control stays
            // empty without it.
            InitializeComponent();
        }
    }
}
