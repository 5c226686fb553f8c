/*
 * Code-behind for a WPF user control that does no work of its own beyond building its XAML-defined
 * layout.
 */
using System.Windows.Controls;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI.CommonWizard
{
    /// <summary>
    /// Interaction logic for PriceBandDownloadBrowseOptions.xaml
    /// </summary>
    public partial class PriceBandDownloadBrowseOptions : UserControl
    {
        public PriceBandDownloadBrowseOptions()
        {
            // InitializeComponent is generated from the XAML, and without this call none of the
            // control's declared content would exist.
            InitializeComponent();
        }
    }
}
