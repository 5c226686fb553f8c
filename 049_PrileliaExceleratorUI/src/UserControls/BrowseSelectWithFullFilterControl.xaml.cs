/*
 * Adds full-text search to the browse grid, with the search text bound to the Text of an element
 * named FilterText. Once the dispatcher is idle, it applies the view model's initial filter value
 * if one is set.
 */
using Prilelia.Wpf.UserControls;
using C1.WPF.DataGrid.Filters;
using C1.WPF.DataGrid;
using System.Windows;
using System.Windows.Data;
using System.Windows.Threading;
using Prilelia.Excelerator.UI.ViewModels;

namespace Prilelia.Excelerator.UI.UserControls
{
	public class BrowseSelectWithFullFilter : BrowseSelect
	{
		public BrowseSelectWithFullFilter()
		{
			var withFullFilterSearchBehavior = new C1FullTextSearchBehavior();
			// Bind the behavior to the input element
			BindingOperations.SetBinding(
				withFullFilterSearchBehavior, //the behavior
				C1FullTextSearchBehavior.FilterProperty,    //|the property it is bound to
				new Binding("Text") { ElementName = "FilterText" });   //the source of the bind                
			C1FullTextSearchBehavior.SetFullTextSearchBehavior(this, withFullFilterSearchBehavior);            

			// Deferred to ContextIdle, so the check runs after construction, when a DataContext
			// may have been assigned.
			Dispatcher.BeginInvoke(
				DispatcherPriority.ContextIdle,
				new System.Action(() =>
				{
					if (DataContext != null)
					{
						var browseViewModel = DataContext as BasicBrowseViewModel;
						if (!string.IsNullOrWhiteSpace(browseViewModel.InitialFilterValue))
						{
							// Clearing the filter first makes the next assignment a real change,
							// so the filter is applied again even if it already holds the same
							// text.
							C1FullTextSearchBehavior.GetFullTextSearchBehavior(this).Filter = "";
							C1FullTextSearchBehavior.GetFullTextSearchBehavior(this).Filter = browseViewModel.InitialFilterValue;
						}
					}
				}));
		}
	}
}
