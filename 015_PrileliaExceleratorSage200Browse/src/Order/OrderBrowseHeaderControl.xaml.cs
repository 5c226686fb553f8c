/*
 * Code-behind for the WPF header control that OrderDetailsBrowseForm places in its top bar; it
 * only loads its XAML.
 */
using System.Windows.Controls;

namespace Prilelia.Excelerator.Sage200.Browses.Order
{
    /// <summary>
    /// Interaction logic for OrderBrowseHeaderControl.xaml
    /// </summary>
    public partial class OrderBrowseHeaderControl : UserControl
    {
        public OrderBrowseHeaderControl()
        {
            InitializeComponent();
        }
    }
}
