/*
 * Only loads the control's XAML layout; no behaviour of its own.
 */
using System.Windows.Controls;

namespace Prilelia.Excelerator.UI.UserControls
{
    public partial class UserOptions : UserControl
    {
        public UserOptions()
        {
            InitializeComponent();
        }
    }
}
