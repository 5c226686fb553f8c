/*
 * Adds the advanced column filter behavior to the browse grid and leaves all other setup to
 * BrowseSelect.
 */
using Prilelia.Wpf.UserControls;
using C1.WPF.DataGrid.Filters;
using C1.WPF.DataGrid;

namespace Prilelia.Excelerator.UI.UserControls
{
	public class BrowseSelectWithColumnFilter : BrowseSelect
	{
		public BrowseSelectWithColumnFilter()
		{
			var withColumnFilters = new C1AdvancedFiltersBehavior();
			C1AdvancedFiltersBehavior.SetAdvancedFiltersBehavior(this, withColumnFilters);
		}
	}
}
