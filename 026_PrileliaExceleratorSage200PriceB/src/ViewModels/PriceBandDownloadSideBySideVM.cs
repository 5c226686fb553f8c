/*
 * Drives a dialog that lists the price bands found on the sheet and downloads their prices for
 * side-by-side output. LoadInitialData must run first: it fetches all price bands from the browse
 * service and builds one ticked row per sheet band, which both commands then read. OK downloads
 * the ticked bands with one download type built from the two ignore flags. Yes opens a stock
 * browse and downloads every listed band for just the picked items. Both go through one helper
 * that fetches the data, asks whether to clear the sheet and returns null on No, so nothing
 * reaches the output action.
 */
using C1.WPF.DataGrid;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.PriceBands.Browses.Prilelia.Sage200Enterprise.PriceBands.Browses;
using Prilelia.Excelerator.Sage200.PriceBands.DocumentFunctions;
using Prilelia.Excelerator.Sage200.PriceBands.DocumentFunctions.Download;
using Prilelia.Excelerator.Shared.DocumentHelpers;
using Prilelia.Excelerator.Sage200.PriceBands.Models;
using Prilelia.Excelerator.Shared.BrowseCore;
using Prilelia.Excelerator.Shared.ExceleratorFunctions;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Wpf;
using Prilelia.Wpf.Async;
using Prilelia.Wpf.Core;
using Prilelia.Wpf.Enums;
using Prilelia.Wpf.Extensions;
using Prilelia.Wpf.ViewModels;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Forms;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxDefaultButton = System.Windows.Forms.MessageBoxDefaultButton;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace Prilelia.Excelerator.Sage200.PriceBands.ViewModels
{
    public class PriceBandDownloadSideBySideVM : PriceBandSelectorBaseVM<PriceBandDownloadVM>, IPriceBandDownloadOptions
    {
        #region Fields
        /// <summary>
        /// Supplies the name and offset of each price band already on the sheet; the offset becomes
        /// each row's SourceId.
        /// </summary>
        private readonly Func<List<(string Name, object GetOffset)>> _getDefaultPriceBands;
        private readonly Func<BrowseGetDataArgs, List<PriceBandBrowseDTO>> _getPriceBandsFunc;
        private readonly Func<PriceBandsDataServiceArgs, List<PriceBandsDTO>> _getSelectedPriceBandsFunc;
        /// <summary>
        /// This and the stock metadata function are handed unchanged to the stock browse that the
        /// Yes command opens.
        /// </summary>
        private readonly Func<BrowseGetDataArgs, List<object>> _getStockDataFunc;
        private bool _ignoreUseStandard;
        private bool _ignoreZeroValue;
        /// <summary>
        /// Receives the downloaded price bands; it is called only after the user agrees to clear
        /// the sheet.
        /// </summary>
        private readonly Action<List<PriceBandsDTO>> _outputFunc;
        private readonly Func<IEnumerable<BrowseMetadata>> _stockMetadataFunc;
        private readonly ISettingsService _settingsService;
        #endregion Fields

        #region Constructors

        /// <summary>
        /// Passing true, false to the base makes the drop-down visible and the text block
        /// collapsed; the OK command the base builds is replaced further down.
        /// </summary>
        public PriceBandDownloadSideBySideVM(Func<List<(string Name, object GetOffset)>> getDefaultPriceBands,
            Func<BrowseGetDataArgs, List<PriceBandBrowseDTO>> getPriceBandsFunc,
            Func<PriceBandsDataServiceArgs, List<PriceBandsDTO>> getSelectedPriceBandsFunc,
            Action<List<PriceBandsDTO>> outputFunc,
            Func<BrowseGetDataArgs, List<object>> getStockDataFunc,
            Func<IEnumerable<BrowseMetadata>> stockMetadataFunc,
            ISettingsService settingsService)
            : base(true, false)
        {
            _getDefaultPriceBands = getDefaultPriceBands ?? throw new ArgumentNullException(nameof(getDefaultPriceBands));
            _outputFunc = outputFunc ?? throw new ArgumentNullException(nameof(outputFunc));
            _getSelectedPriceBandsFunc = getSelectedPriceBandsFunc ?? throw new ArgumentNullException(nameof(getSelectedPriceBandsFunc));
            _getPriceBandsFunc = getPriceBandsFunc ?? throw new ArgumentNullException(nameof(getPriceBandsFunc));
            _getStockDataFunc = getStockDataFunc ?? throw new ArgumentNullException(nameof(getStockDataFunc));
            _stockMetadataFunc = stockMetadataFunc ?? throw new ArgumentNullException(nameof(stockMetadataFunc));
            // Unlike the other dependencies this one is not checked for null; it is only passed on
            // to the stock browse.
            _settingsService = settingsService;
            // Adds a Yes button beside OK and Cancel, captioned below as the item picker.
            Buttons = MessageBoxWindowButtons.Ok | MessageBoxWindowButtons.Yes | MessageBoxWindowButtons.Cancel;

            YesButtonCaption = "Select Items...";
            YesButtonTooltip = "Select individual items (only possible if selecting one price band)";

            YesCommand = new AsyncCommand(async () =>
            {
                // Set before the browse opens, so it stays true even when the browse is cancelled.
                ShowItems = true;
                var (success, selectedStock) = SelectProductsFromProducts();
                if (success)
                {
                    var downloadParameters = new List<PriceBandDownloadParameters>();

                    // Every listed band is included, not just the ticked ones, and each is limited
                    // to the chosen stock codes.
                    foreach (var pb in PriceBandsList)
                    {
                        downloadParameters.Add(new PriceBandDownloadParameters(pb.Name,
                        PriceBandDownloadType.SelectedProducts, selectedStock));
                    }

                    var priceBandsSideBySide = await DownloadAndPutDtoOnSideBySideSheet(downloadParameters);

                    // A "No" on the clear-sheet prompt makes the download return null, and then
                    // nothing is passed to the output action, as in the OK path.
                    if (priceBandsSideBySide != null)
                        _outputFunc(priceBandsSideBySide);
                }

                ///Setting the result forces the MessageBoxViewModel
                //// window to close
                Result = MessageBoxWindowResult.OK;

                // The window closes with an OK result even when the browse was cancelled or the
                // clear prompt was declined; the can-execute check passes the command itself,
                // which OKAllowed ignores.
                CloseWindow();
            }, () => OKAllowed(YesCommand));
            // Replaces the base's OK command; the base's item-change handler reads OKCommand when
            // it fires, so it refreshes this command.
            OKCommand = new AsyncCommand(async () =>
            {
                // Holds the names of the ticked price bands.
                var selectedStock = PriceBandsList.Where(p => p.IsSelected).Select(x => x.Name).ToList();

                // One type applies to all bands, taken from the dialog-level flags rather than
                // each row's own IgnoreZeroPrice and IgnoreUseStandardPrice.
                var selectedDownloadType = PriceBandDownloadVM.GetDownloadType(IgnoreZeroValue, IgnoreUseStandard);

                var downloadParameters = selectedStock.Select(p => new PriceBandDownloadParameters
                {
                    PriceBandDownloadType = selectedDownloadType,
                    Name = p
                }).ToList();

                var priceBandsSideBySide = await DownloadAndPutDtoOnSideBySideSheet(downloadParameters);

                // On a declined prompt the window stays open, so the selection can be changed and
                // OK pressed again.
                if (priceBandsSideBySide != null)
                {
                    _outputFunc(priceBandsSideBySide);

                    CloseWindow();
                }
            }, () => OKAllowed(OKCommand));

            
        }

        #endregion Constructors

        #region Properties

        public bool ShowItems { get; private set; }


        #endregion Properties

        #region IPriceBandDownloadOptions interface

        /// <summary>
        /// Each option setter stores the value and then re-queries whether Yes can run.
        /// </summary>
        public bool IgnoreUseStandard
        {
            get => _ignoreUseStandard;
            set
            {
                SetPropertyValue(value, ref _ignoreUseStandard, nameof(IgnoreUseStandard));

                YesCommand.RaiseCanExecuteChanged();
            }
        }
        public bool IgnoreZeroValue
        {
            get => _ignoreZeroValue;
            set
            {
                SetPropertyValue(value, ref _ignoreZeroValue, nameof(IgnoreZeroValue));

                YesCommand.RaiseCanExecuteChanged();
            }
        }

        #endregion IPriceBandDownloadOptions interface

        #region Methods

        public async Task LoadInitialData()
        {
            var priceBandsOnSheet = _getDefaultPriceBands();
            List<PriceBandBrowseDTO> browsePriceBands = null;
            var dataArgs = new BrowseGetDataArgs(new List<string>());
            await RunMonitoredAsyncBeforeWindow(async monitoringArgs =>
            {
                AsyncAdornerStatusViewModel.CommandLoadingText = "Getting price bands";
                // The service call runs off the UI thread; the outer ConfigureAwait(true) resumes
                // on the captured context before the rows below are built and bound.
                await Task.Run(() => browsePriceBands = _getPriceBandsFunc(dataArgs)).ConfigureAwait(false);
            }, new BrowseServiceArgs()).ConfigureAwait(true);

            // One row per sheet band, in sheet order; Description is null when no fetched band has
            // the same name. Each row starts ticked with both ignore flags on and gets its own
            // collection of every fetched band, so 3 sheet bands and 40 fetched ones give 3 rows
            // of 40 choices.
            var dtos = priceBandsOnSheet.Select(p => new PriceBandDownloadVM()
            {
                Name = p.Name,
                Description = browsePriceBands.FirstOrDefault(x => x.Name == p.Name)?.Description,
                SourceId = p.GetOffset,
                IgnoreUseStandardPrice = true,
                IgnoreZeroPrice = true,
                IsSelected = true,
                PriceBands = new ObservableCollection<PriceBandBrowseDTO>(browsePriceBands)
            }).ToList();

            // Assigning through the base setter hooks item changes to the OK command; the explicit
            // refreshes below cover the new list itself.
            PriceBandsList = new ObservableItemsCollection<PriceBandDownloadVM>(dtos);
            YesCommand.RaiseCanExecuteChanged();

            OKCommand.RaiseCanExecuteChanged();
        }
        /// <summary>
        /// Opens a multi-select stock browse and returns the first column of each chosen row, plus
        /// whether the browse ended with OK.
        /// </summary>
        private (bool success, List<string> selectedStock) SelectProductsFromProducts()
        {
            var pStockBrowse = new PriceBandsStockBrowse(_getStockDataFunc, _stockMetadataFunc, _settingsService);

            var selectedStock = new List<string>();
            pStockBrowse.UseMultiSelectionDelegate = () => true;
            pStockBrowse.OnSelectedMethodToInvoke = (vm, idx) =>
            {
                // Each selected row is cast to a string sequence and its first value taken as the
                // stock code; later selections are appended to earlier ones.
                selectedStock.AddRange(((SynchronizedObservableCollection<object>)vm.SelectedData)
                    .Select(x => ((IEnumerable<string>)x).ElementAt(0)));
            };
            pStockBrowse.DisplayBrowse();

            // Only an OK result returns the collected codes; any other result gives false and an
            // empty list.
            if (pStockBrowse.Result == MessageBoxWindowResult.OK)
                return (true, selectedStock);
            return (false, new List<string>());
        }

        /// <summary>
        /// Returns true for any argument, so both commands here stay enabled even with no band
        /// ticked, unlike the base rule.
        /// </summary>
        protected override bool OKAllowed(object obj)
        {
            return true;
        }
        /// <summary>
        /// Fetches the requested bands, asks whether to clear the sheet and returns the DTOs for
        /// the caller to output, or null when the answer is not Yes.
        /// </summary>
        private async Task<List<PriceBandsDTO>> DownloadAndPutDtoOnSideBySideSheet(List<PriceBandDownloadParameters> downloadParameters, int getOffset = -1)
        {
            var priceBandDTOs = new List<PriceBandsDTO>();

            var priceBands = new List<PriceBandsDTO>();

            // The fetch runs before the clear prompt, so a No still costs the full download.
            await (RunMonitoredAsyncBeforeWindow(async d =>
            {
                AsyncAdornerStatusViewModel.CommandLoadingText = "Getting selected price bands";

                var dataArgs = new PriceBandsDataServiceArgs(downloadParameters, new List<string>());

                priceBandDTOs = await Task.Run(() => priceBandDTOs = _getSelectedPriceBandsFunc(dataArgs));
            }, new TaskServiceArgs(), false));

            // Any answer other than Yes yields null, which both callers treat as a cancel.
            if (CustomMessage.ShowMessage("Do you want to clear all data on the sheet?", "Confirm...", MessageBoxIcon.Question, MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1) != DialogResult.Yes)
            {
                return null;
            }

            // A positive offset prepends that many empty DTOs, so 2 gives two blanks followed by
            // the fetched bands; the default of -1 adds none.
            if (getOffset > 0)
            {
                for (int i = getOffset; i > 0; i--)
                {
                    priceBands.Add(new PriceBandsDTO());
                }
            }
            priceBands.AddRange(priceBandDTOs);

            return priceBands;
        }
        #endregion Methods
    }
}
