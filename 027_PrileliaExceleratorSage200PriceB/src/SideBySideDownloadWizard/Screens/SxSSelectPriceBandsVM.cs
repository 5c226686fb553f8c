using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows.Controls;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.PriceBands.UI.CommonWizard;
using Prilelia.Excelerator.Sage200.PriceBands.UI.CommonWizard.Screens;
using Prilelia.Excelerator.UI.Wizard;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI.SideBySideDownloadWizard.Screens
{
    /// <summary>
    /// The side-by-side page: one row per band slot of the sheet, starting with the band the sheet
    /// names there; each row can be set to any of the company's price bands.
    /// </summary>
    public class SxSSelectPriceBandsVM : WizardPageVM
    {
        public SxSSelectPriceBandsVM(WizardViewModel wizardViewModel, List<(string, object)> defaultPriceBands, Func<BrowseGetDataArgs, List<PriceBandBrowseDTO>> getPriceBandsFunc)
            : base(wizardViewModel, Steps.PriceBands, "Select Price Bands")
        {
            var priceBands = new ObservableCollection<PriceBandBrowseDTO>(getPriceBandsFunc(new BrowseGetDataArgs()));
            PriceBandsList = new ObservableCollection<PriceBandDownloadVM>(defaultPriceBands
                .Select(x => new PriceBandDownloadVM { Name = x.Item1, SourceId = x.Item2, PriceBands = priceBands }));
        }

        public ObservableCollection<PriceBandDownloadVM> PriceBandsList { get; }

        protected override UserControl CreateView() => new PriceBandSelectorDownload { DataContext = this };
    }
}
