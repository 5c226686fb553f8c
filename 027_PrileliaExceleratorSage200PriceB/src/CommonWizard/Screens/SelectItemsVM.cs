/*
 * Backs the stock item page. The stock browse is wired to a browse view model that the page's
 * browse control binds to, and SelectedProducts reads back the code of each row picked there.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows.Controls;
using Autofac.Events;
using Prilelia.Excelerator.Sage200.PriceBands.UI.Browses;
using Prilelia.Excelerator.UI.UserControls;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Excelerator.UI.Wizard;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI.CommonWizard.Screens
{
    /// <summary>
    /// The page that picks the stock items to download; none picked downloads every item of the
    /// bands.
    /// </summary>
    public class SelectItemsVM : WizardPageVM
    {
        private readonly BasicBrowseViewModel _browseViewModel;

        public SelectItemsVM(PriceBandsStockBrowse stockBrowse, WizardViewModel wizardViewModel, IEventPublisher eventPublisher)
            : base(wizardViewModel, Steps.StockItems, "Select Stock Items")
        {
            _browseViewModel = new BasicBrowseViewModel(stockBrowse, eventPublisher);
            stockBrowse.InitialiseViewModel(_browseViewModel);
        }

        /// <summary>
        /// Empty when nothing is picked; Next stays enabled on this page because IsNextEnabled is
        /// not overridden.
        /// </summary>
        public List<string> SelectedProducts => _browseViewModel.SelectedData.Select(_browseViewModel.PrimaryColumnValue).ToList();

        /// <summary>
        /// A new control is made only once, since the base caches the view on first read.
        /// </summary>
        protected override UserControl CreateView() => new AdvBrowseControl { DataContext = _browseViewModel };
    }
}
