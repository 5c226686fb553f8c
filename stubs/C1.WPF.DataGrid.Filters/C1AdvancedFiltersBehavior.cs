// Stand-in for ComponentOne's C1.WPF.DataGrid.Filters.C1AdvancedFiltersBehavior (not to be had):
// attached to a grid, it marks the grid as filtered column by column through the columns' filter
// editors, which this stand-in does not draw. Only compiled here: WPF does not run under Mono.
using System.Windows;

namespace C1.WPF.DataGrid.Filters
{
    public partial class C1AdvancedFiltersBehavior : DependencyObject
    {
        public static readonly DependencyProperty AdvancedFiltersBehaviorProperty = DependencyProperty.RegisterAttached(
            "AdvancedFiltersBehavior", typeof(C1AdvancedFiltersBehavior), typeof(C1AdvancedFiltersBehavior));

        public static C1AdvancedFiltersBehavior GetAdvancedFiltersBehavior(DependencyObject grid)
        {
            return (C1AdvancedFiltersBehavior)grid.GetValue(AdvancedFiltersBehaviorProperty);
        }

        public static void SetAdvancedFiltersBehavior(DependencyObject grid, C1AdvancedFiltersBehavior value)
        {
            grid.SetValue(AdvancedFiltersBehaviorProperty, value);
        }
    }
}
