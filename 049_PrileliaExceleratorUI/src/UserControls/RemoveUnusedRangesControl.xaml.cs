/*
 * Only loads the control's XAML layout; it adds no behaviour of its own.
 */
using System.Windows.Controls;

namespace Prilelia.Excelerator.UI.UserControls
{
    public partial class RemoveUnusedRangesControl : UserControl
    {
        public RemoveUnusedRangesControl()
        {
            InitializeComponent();
        }
    }
}
