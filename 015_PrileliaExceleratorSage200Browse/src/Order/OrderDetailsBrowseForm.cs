/*
 * Advanced browse form that puts an OrderBrowseHeaderControl at the left of its top content bar.
 */
using System.Windows;
using Prilelia.Excelerator.UI.Views;

namespace Prilelia.Excelerator.Sage200.Browses.Order
{
    public class OrderDetailsBrowseForm : AdvBrowseForm
    {
        protected override FrameworkElement ContentTopBarLeft()
        {
            return new OrderBrowseHeaderControl();
        }
    }
}
