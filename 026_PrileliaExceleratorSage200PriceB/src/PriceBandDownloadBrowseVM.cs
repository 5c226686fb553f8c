/*
 * Lets the user pick price bands in a browse and turns the picks into download parameters by one
 * of two paths. OK builds one parameter per selected band, with a download type derived from the
 * two ignore flags. Yes opens an item browse for the first selected band and, once that browse
 * returns OK, builds parameters for every selected band with the chosen stock codes. Both paths
 * save changed flags before calling the base OK handler, and GetSelectedData then sends
 * _priceBandsToDownload to the browse service.
 */
using System;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf.Enums;
using Prilelia.Wpf.Async;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using System.Collections.Generic;
using Prilelia.Sage200.Finance.Types.PriceBands;
using Prilelia.Excelerator.Sage200.PriceBands.Browses.Prilelia.Sage200Enterprise.PriceBands.Browses;
using Prilelia.Excelerator.Sage200.PriceBands.ViewModels;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Types.Attributes;
using System.Linq;
using System.Threading.Tasks;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Shared;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Types.Brand;
using Prilelia.DTO.Model;
using Prilelia.DTO.UI.Logic.Attributes;
using Prilelia.Sage200.Finance.Data.Brand;
using Prilelia.DTO.Base.MetaData;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Excelerator.Sage200.PriceBands
{
    public class PriceBandDownloadBrowseVM : BasicBrowseViewModel, IPriceBandDownloadOptions
    {
        private Func<ActiveBrowseGetDataArgs, List<object>> _getStockDataFunc;
        private bool _ignoreUseStandard;
        private bool _ignoreZeroValue;
        private readonly IPriceBandsAPI _priceBandsApi;
        private bool _showItemSelection;
        private Func<IEnumerable<BrowseMetadata>> _stockMetadataFunc;
        /// <summary>
        /// Rebuilt by the OK and Yes paths and read by GetSelectedData; it starts empty, so a fetch
        /// before either path sends no bands.
        /// </summary>
        private List<PriceBandDownloadParameters> _priceBandsToDownload { get; set; }
        private ISettingsService _settingsService;

        public PriceBandDownloadBrowseVM(Func<ActiveBrowseGetDataArgs, List<object>> getStockDataFunc, Func<IEnumerable<BrowseMetadata>> stockMetadataFunc, IPriceBandsAPI priceBandsApi, ISettingsService settingsService)
        {
            _getStockDataFunc = getStockDataFunc ?? throw new ArgumentNullException(nameof(getStockDataFunc));
            _stockMetadataFunc = stockMetadataFunc ?? throw new ArgumentNullException(nameof(stockMetadataFunc));
            _priceBandsApi = priceBandsApi ?? throw new ArgumentNullException(nameof(priceBandsApi));
            _priceBandsToDownload = new List<PriceBandDownloadParameters>();
            _settingsService = settingsService;
            Buttons = MessageBoxWindowButtons.YesNoCancelOK;
            YesButtonCaption = "Select Items...";
            YesButtonTooltip = "Select individual items (only possible if selecting one limited or only universal price bands)";

            // Re-evaluates whether Yes is enabled whenever the selection changes; the handler only
            // runs on later changes, by which time YesCommand has been assigned below.
            SelectedData.CollectionChanged += (o, e) => YesCommand.RaiseCanExecuteChanged();
            // Yes is enabled with at least one selected row and either a single row or no row
            // typed Limited: two universal bands enable it, a universal plus a limited band
            // disables it, and one limited band alone enables it.
            YesCommand = new AsyncCommand(async o =>
            {
                ShowItems = true;
                // Cleared first so that cancelling the item browse leaves no bands from an earlier
                // pass to download.
                _priceBandsToDownload.Clear();

                // Only the first selected band is shown for item picking, yet the stock codes
                // chosen there are applied to every selected band below; a row that is not a
                // PriceBandBrowseDTO makes this line throw.
                var name = (SelectedData[0] as PriceBandBrowseDTO).Name;
                var (bPriceBandsSelected, selectedStockCodes) = SelectProductsFromPriceBandList(name);
                if (bPriceBandsSelected)
                {
                    var names = SelectedData.Select(PrimaryColumnValue);
                    // Uses ValueGreaterThanZero for each band regardless of the ignore flags,
                    // which only shaped the item browse.
                    _priceBandsToDownload = names.Select(p => new PriceBandDownloadParameters(p, PriceBandDownloadType.ValueGreaterThanZero, selectedStockCodes)).ToList();
                    await (SaveSettings());
                    await base.OnOkSelected();
                }
            }, o => SelectedData != null && SelectedData.Count > 0 &&
            (SelectedData.Count == 1 || !SelectedData.Any(x => (x as PriceBandBrowseDTO).PriceBandType == "Limited"))
);
        }

        #region Привязки

        public bool ShowItemSelection
        {
            get { return _showItemSelection; }
            set
            {
                SetPropertyValue(value, ref _showItemSelection);
            }
        }

        public bool IgnoreUseStandard
        {
            get
            {
                return _ignoreUseStandard;
            }
            set
            {
                SetPropertyValue(value, ref _ignoreUseStandard);
            }
        }

        public bool IgnoreZeroValue
        {
            get
            {
                return _ignoreZeroValue;
            }
            set
            {
                SetPropertyValue(value, ref _ignoreZeroValue);
            }
        }

        public bool ShowItems { get; private set; }

        #endregion Привязки

        /// <summary>
        /// The base result must be a PriceBandDownloadSettings, otherwise the cast yields null and
        /// the next line throws.
        /// </summary>
        protected override BrowseSettings CreateSaveSettings(IDictionary<string, int> fields)
        {
            var base_settings = (base.CreateSaveSettings(fields) as PriceBandDownloadSettings);
            base_settings.IgnoreZeroValue = this.IgnoreZeroValue;
            base_settings.IgnoreUseStandard = this.IgnoreUseStandard;
            return base_settings;
        }

        protected override void CopySettingsToVM(BrowseSettings settings)
        {
            base.CopySettingsToVM(settings);
            this.IgnoreUseStandard = (settings as PriceBandDownloadSettings).IgnoreUseStandard;
            this.IgnoreZeroValue = (settings as PriceBandDownloadSettings).IgnoreZeroValue;
        }

        /// <summary>
        /// Writes only when either flag differs from the stored settings, passing the stored
        /// VisibleFields so the saved column layout is kept; for example, stored IgnoreZeroValue
        /// false with current true triggers a save, while both unchanged skips it.
        /// </summary>
        protected async Task SaveSettings()
        {
            var base_settings = (await this.GetSettings() as PriceBandDownloadSettings);
            if ((base_settings.IgnoreUseStandard != this.IgnoreUseStandard) || (base_settings.IgnoreZeroValue != this.IgnoreZeroValue))
            {
                await this.SaveSettings(base_settings.VisibleFields);
            }
        }

        protected override async Task OnOkSelected()
        {
            await this.SaveSettings();

            PriceBandDownloadType selectedDownloadType = PriceBandDownloadVM.GetDownloadType(IgnoreZeroValue, IgnoreUseStandard);
            var names = SelectedData.Select(PrimaryColumnValue);
            // Unlike the Yes path, no stock codes are set, so each parameter carries only the band
            // name and the type.
            _priceBandsToDownload = names.Select(p => new PriceBandDownloadParameters { PriceBandDownloadType = selectedDownloadType, Name = p }).ToList();
            await base.OnOkSelected();
        }


        protected override async Task GetSelectedData()
        {
            BeginLoading();
            IEnumerable<object> selData = null;
            var dataArgs = new PriceBandsDataServiceArgs(_priceBandsToDownload, new List<string>());
            // The service call uses ConfigureAwait(false), while the outer await uses
            // ConfigureAwait(true) so EndLoading and the FullSelectedData assignment resume on the
            // captured context; selData stays null if the call never assigns it.
            await RunMonitoredAsyncTask(async serviceArgs =>
            {
                var selectedData = await BrowseService.GetSelectedData(dataArgs).ConfigureAwait(false);
                selData = selectedData;

            }, dataArgs, @"Getting selected price bands"
            ).ConfigureAwait(true);
            EndLoading();
            FullSelectedData = selData;
        }

        /// <summary>
        /// Opens an item browse for one band with the flag-derived download type and no stock code
        /// filter, then reads its Result after DisplayBrowse returns: OK gives true with the chosen
        /// stock codes, anything else gives false and an empty list.
        /// </summary>
        private (bool ok, List<string> codes) SelectProductsFromPriceBandList(string priceBand)
        {
            var selectedDownloadType = PriceBandDownloadVM.GetDownloadType(IgnoreZeroValue, IgnoreUseStandard);

            var downloadParameters = new PriceBandDownloadParameters(priceBand, selectedDownloadType, null);
            var browse = new PriceBandItemsBrowse(_priceBandsApi, downloadParameters, _settingsService);
            browse.UseMultiSelectionDelegate = () => true;
            browse.Caption = "Prices for " + downloadParameters.Name;
            browse.DisplayBrowse();

            if (browse.Result == MessageBoxWindowResult.OK)
                return (true, browse.SelectedStockCodes);
            else
                return (false, new List<string>());
        }
    }
}
