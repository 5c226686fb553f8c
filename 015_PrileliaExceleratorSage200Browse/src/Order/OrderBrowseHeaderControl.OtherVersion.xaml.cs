/*
 * WPF control for the order browse header, whose content comes from its XAML.
 */
namespace Prilelia.Excelerator.Sage200.Browses.Order
{
    using System.Windows.Controls;

    public partial class OrderBrowseHeaderControl : UserControl
    {
        public OrderBrowseHeaderControl()
        {
            this.InitializeComponent();
        }
    }
}
