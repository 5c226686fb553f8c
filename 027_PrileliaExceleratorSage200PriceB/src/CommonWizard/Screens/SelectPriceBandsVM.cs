/*
 * Backs the price band page. The price band browse is wired to a browse view model that the page's
 * browse control binds to, and SelectedPriceBands reads back the name of each band picked there.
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
    /// The page that picks the price bands to download from the price band browse.
    /// </summary>
    public class SelectPriceBandsVM : WizardPageVM
    {
        private readonly BasicBrowseViewModel _browseViewModel;

        public SelectPriceBandsVM(WizardViewModel wizardViewModel, IEventPublisher eventPublisher, PriceBandsBrowseByList priceBandsBrowse)
            : base(wizardViewModel, Steps.PriceBands, "Select Price Bands")
        {
            _browseViewModel = new BasicBrowseViewModel(priceBandsBrowse, eventPublisher);
            priceBandsBrowse.InitialiseViewModel(_browseViewModel);
        }

        /// <summary>
        /// Each value comes from the browse view model's PrimaryColumnValue, which for this browse
        /// gives the band's name.
        /// </summary>
        public List<string> SelectedPriceBands => _browseViewModel.SelectedData.Select(_browseViewModel.PrimaryColumnValue).ToList();

        /// <summary>
        /// Next stays disabled while no band is picked.
        /// </summary>
        public override bool IsNextEnabled => _browseViewModel.SelectedData.Count > 0;

        protected override UserControl CreateView() => new AdvBrowseControl { DataContext = _browseViewModel };
    }
}
