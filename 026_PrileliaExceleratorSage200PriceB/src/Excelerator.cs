/*
 * Drives a price-band workbook: downloading bands onto the sheet, reading them back, validating,
 * saving and reporting per-band results. The "UsePriceBandSideBySide" option picks one of two
 * sheet layouts, and most methods branch on it. Download, ValidateBatch and SaveBatch first check
 * that the layout's stock item code range exists on the sheet. The price band API and service are
 * cast out of the service aggregate once, in the constructor. Validate and save set the service's
 * validation-mode flag before handing off to the base class, and saved batches are turned into
 * ResultsEvent tables and published.
 */
using Autofac.Extras.AggregateService;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Services.PriceBands;
using Prilelia.Excelerator.Sage200.Types.Events;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Exceptions;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.Ranges;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Types.PriceBands;
using Prilelia.Sage200.Types.Interfaces;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;

namespace Prilelia.Excelerator.Sage200.PriceBands
{
    public partial class Excelerator : S200TransactionsExceleratorBase
    {
        /// <summary>
        /// Holds the batch that PopulateFromSheetWithConfirmation loaded and had the API fill in;
        /// it is null until then, or when the sheet load returns nothing.
        /// </summary>
        private PriceBandsBaseDTO _priceBandBaseDto;

        private readonly IPriceBandsAPI _priceBandsAPI;
        private readonly PriceBandsExceleratorService _priceBandsExceleratorService;

        public Excelerator(IS200ExceleratorBaseServiceAggregate serviceAggregate)
            : base(serviceAggregate)
        {
            // Both casts throw InvalidCastException unless the aggregate supplies the price band
            // API and service types, which every download, validate and save path depends on.
            _priceBandsAPI = (IPriceBandsAPI)BusinessAPI;
            _priceBandsExceleratorService = (PriceBandsExceleratorService)serviceAggregate.ExceleratorServicesBase;
        }

        protected override string ProgramName
        {
            get { return "Sage200 Price Bands Excelerator"; }
        }

        protected override string HelpFileName
        {
            get { return String.Empty; }
        }

        /// <summary>
        /// The side-by-side layout always asks for confirmation before saving; the single-list
        /// layout leaves the choice to the base class.
        /// </summary>
        protected override bool DisplaySaveConfirmation()
        {
            return OptionsConfigurationService.GetBooleanValue("UsePriceBandSideBySide") ||
                base.DisplaySaveConfirmation();
        }

        /// <summary>
        /// Returns only the column headers with no rows; the per-band rows are built by
        /// ConvertDTOTOResultsListViewModel in DisplaySaveResult.
        /// </summary>
        protected override ResultsEvent CreateResultsListViewModelHelper(IMainBusinessObject result, bool isSaved)
        {
            return new ResultsEvent(new List<String>() { "Price Band", "Items Added", "Items Updated", "No of Lines" }, new List<object>(), "");
        }

        public static ResultsEvent ConvertDTOTOResultsListViewModel(IEnumerable<PriceBandsDTO> priceBands, bool isSaved, string helpPage)
        {
            var resultsListViewModel =
                new ResultsEvent(
                    new List<string> { "Price Band", "Items Added", "Items Updated", "No of Lines" },
                    new List<object>(), helpPage);
            
            // Counts Price Bands that did have items added or updated so it can report accurately if
            // nothing was updated or just that there is nothing to update (ie if Price Bands are empty).
            var numberThatHaveNotIntentionallyBeenLeftBlank = 0;
            // Adds one row per band: name, items added, items updated and line count; for example,
            // a band with 5 children, 2 added and 1 updated gives the row ["Band", "2", "1", "5"].
            foreach (var priceBandDTO in priceBands)
            {
                // The line count is read before CalculateTotals runs, while the added and updated
                // figures are read after it.
                var noOfLines = priceBandDTO.Children.Count.ToString();
                priceBandDTO.CalculateTotals();
                resultsListViewModel.ResultsList.Add(new List<string> { priceBandDTO.Name, priceBandDTO.ItemsAdded.ToString(), priceBandDTO.ItemsUpdated.ToString(), noOfLines });

                if (priceBandDTO.ItemsAdded > 0 || priceBandDTO.ItemsUpdated > 0)
                {
                    numberThatHaveNotIntentionallyBeenLeftBlank++;
                }
            }

            var message = isSaved ? "changed" : "validated";
            // When no band had anything added or updated, the header is, for example, "No changes
            // found so nothing validated." with isSaved false.
            if (numberThatHaveNotIntentionallyBeenLeftBlank == 0)
            {
                resultsListViewModel.Header = "No changes found so nothing " + message + (".");
            }
            else
            {
                // Otherwise the header counts every row in the results list, not only the changed
                // bands: three bands with one changed gives "3 Price Bands have been changed.".
                resultsListViewModel.Header = numberThatHaveNotIntentionallyBeenLeftBlank > 0 ? resultsListViewModel.ResultsList.Count + " Price Bands have been " + message + (".") : string.Format("Single Price Band {0} {1}.", ((IList)resultsListViewModel.ResultsList[0])[0], message);
            }

            return resultsListViewModel;
        }

        protected override bool WasDataFound(MainBusinessDTO mainBusinessDTO)
        {
            var dto = (PriceBandsBaseDTO)mainBusinessDTO;
            // The side-by-side layout counts bands under MainPriceBand, and the single list counts
            // PriceBandDetailList, so an empty list means no data was found for that layout.
            return OptionsConfigurationService.GetBooleanValue("UsePriceBandSideBySide") ? dto.MainPriceBand.PriceBands.Count > 0 : dto.PriceBandDetailList.Count > 0;
        }

        protected override void DisplayNothingSavedResult(IMainBusinessObject result)
        {
            // The nothing-saved path reuses the full save display, so the user still sees the
            // per-band table with zero counts.
            DisplaySaveResult(result);
        }

        protected override void DisplaySaveResult(IMainBusinessObject result)
        {
            if (OptionsConfigurationService.GetBooleanValue("UsePriceBandSideBySide"))
            {
                var batchDto = (PriceBandsBaseDTO)result;
                // Both layouts pass isSaved true, so the header says "changed"; they differ only
                // in which list of bands is reported.
                var resultsEvent = ConvertDTOTOResultsListViewModel(batchDto.MainPriceBand.PriceBands, true, ValidationHelpPage);
                EventPublisher.Publish(resultsEvent);
                return;
            }

            var resultsListViewModel = ConvertDTOTOResultsListViewModel(((PriceBandsBaseDTO)result).PriceBandDetailList, true, ValidationHelpPage);
            EventPublisher.Publish(resultsListViewModel);
        }

        protected override void UpdateSheetAfterSave(IMainBusinessObject batchDTO)
        {
            // Leave the sheet mainly as the user has it. The sheet does need updating but becomes as complicated as downloading again.
            // The user's probably keeping the sheet open after save to view results so we don't want to move to where they are currently working.
        }

        protected override bool CheckIfAnySaved(MainBusinessDTO data)
        {
            // Gives false when no detail line is saved or the lists are empty.
            var dto = (PriceBandsBaseDTO)data;

            // Branches on the batch's own PriceBandType rather than the side-by-side option.
            if (dto.PriceBandType == PriceBandType.SingleSideBySide)
            {
                return dto.PriceBandDetailList.Any(x => x.PriceBandDetailList.Any(child => child.IsSaved));
            }

            return dto.MainPriceBand.PriceBands.Any(x => x.PriceBandDetailList.Any(g => g.IsSaved));
        }

        public virtual void PopulateFromSheetWithConfirmation()
        {
            // Any range error stops the load before the sheet is read.
            if (ValidateRanges().Any())
            {
                return;
            }

            _priceBandBaseDto = (PriceBandsBaseDTO)ExceleratorServicesBase.LoadSheet();

            if (_priceBandBaseDto != null)
            {
                var isSideBySide = OptionsConfigurationService.GetBooleanValue("UsePriceBandSideBySide");
                // The API returns the filled-in batch, which replaces the one read from the sheet
                // and is what gets written back.
                _priceBandBaseDto = _priceBandsAPI.PopulatePriceBandsDetails(_priceBandBaseDto);

                if (isSideBySide)
                {
                    var priceBandsToSheet = new PriceBandsToSheet(RangeGroupStatusCache, SpreadsheetIOAPI);

                    // Reset is called on a new writer before any band is placed.
                    priceBandsToSheet.Reset();

                    foreach (var mainPriceBand in _priceBandBaseDto.MainPriceBand.PriceBands)
                    {
                        // Convert.ToInt32 throws when SourceId cannot be read as a number.
                        priceBandsToSheet.PutPriceBandsOnTheSheet(Convert.ToInt32(mainPriceBand.SourceId), mainPriceBand);
                    }
                }
                else
                {
                    foreach (var detail in _priceBandBaseDto.PriceBandDetailList)
                    {
                        var sourceId = Convert.ToInt32(detail.SourceId);
                        // sourceId is passed by ref and may be changed by the call; it is rebuilt
                        // from each detail, so changes never carry over to the next one.
                        SpreadsheetIOAPI.PutDTOToSheet(detail, ref sourceId);
                    }
                }
            }
        }

        /// <summary>
        /// Only fetches the bands matching the parameters; nothing is written to the sheet here,
        /// and the second list is passed in empty.
        /// </summary>
        private List<PriceBandsDTO> DownloadAndPutDtoOnSideBySideSheet(List<PriceBandDownloadParameters> downloadParameters, int getOffset = -1)
        {
            var priceBandsDataArgs = new PriceBandsDataServiceArgs(downloadParameters, new List<string>());
            return _priceBandsAPI.GetPriceBandByParameters(priceBandsDataArgs);
        }

        private void OutputSideBySidePriceLists(List<PriceBandsDTO> priceBands)
        {
            // Each output uses a fresh, reset writer, so earlier placement state is not reused.
            var priceBandsToSheet = new PriceBandsToSheet(RangeGroupStatusCache, SpreadsheetIOAPI);

            priceBandsToSheet.Reset();

            priceBandsToSheet.PutPriceBands(priceBands);
        }

        public void Download()
        {
            // Checks run in order: enquiry permission, range validation, then the layout's key
            // range; each failure reports its own message and stops the download.
            if (!_priceBandsAPI.CanEnquire())
            {
                var businessError = new BusinessErrorEvent("You cannot download Price Band(s) because this feature is disabled in Sage. Please contact Sage Administrator. ", "");
                EventPublisher.Publish(businessError);
                return;
            }
            if (ValidateRanges().Any())
            {
                return;
            }

            var isSideBySide = OptionsConfigurationService.GetBooleanValue("UsePriceBandSideBySide");

            if (!IsKeyRangeExist(isSideBySide))
            {
                return;
            }

            if (isSideBySide)
            {
                DownloadPriceBandsForSideBySide(false);
            }
            else
            {
                DownloadSingleList();
            }
        }

        private void DownloadSingleList()
        {
            // The selection result is read straight after Publish, so it must be filled in by a
            // handler while the event is being published.
            var downloadSelectionEvent = new SingleListDownloadSelectionEvent(IsMultiplePriceBandList(false));
            EventPublisher.Publish(downloadSelectionEvent);

            var itemDownload = downloadSelectionEvent.Result;

            if (itemDownload.Continue)
            {
                var priceBandsList = itemDownload.PriceBandsList;
                // If any chosen band has a start date, both StartDate and EndDate ranges must be
                // on the sheet, otherwise the download throws and lists the dated bands joined by
                // commas.
                if (priceBandsList.Any(priceBandsDto => priceBandsDto.HasAStartDate()))
                {
                    var datedPriceBandNames = priceBandsList.Where(priceBandsDto => priceBandsDto.HasAStartDate()).Select(x => x.Name);
                    if (!RangeGroupStatusCache.GetData().PropertyExists<PriceBandsExtDTO>(x => x.StartDate)
                        || !RangeGroupStatusCache.GetData().PropertyExists<PriceBandsExtDTO>(x => x.EndDate))
                    {
                        throw new ExceleratorException("The following Price bands use dates but you've not included date ranges on the sheet: " +
                            string.Join(",", datedPriceBandNames));
                    }
                }
                if (itemDownload.DownloadStartPosition == DownloadClearOptionEnum.ClearAll)
                {
                    // Clearing happens before the starting point is worked out, so
                    // GetStartingPoint sees the emptied sheet.
                    SpreadsheetIOAPI.ClearAllRanges();
                }
                var startingPoint = ExceleratorBase.GetStartingPoint(itemDownload.DownloadStartPosition, SpreadsheetIOAPI);
                SpreadsheetIOAPI.PutDTOListToSheet(((IList)priceBandsList.ToList()), ref startingPoint);
            }
        }

        private bool IsMultiplePriceBandList(bool isSideBySide)
        {
            // Always false in the side-by-side layout; in the single-list layout it is true only
            // when the Name range has more than one row.
            if (isSideBySide)
            {
                return false;
            }
            var rangeGroupStatusCache = RangeGroupStatusCache;

            if (!rangeGroupStatusCache.GetData().PropertyExists<PriceBandsExtDTO>(x => x.Name))
            {
                // A missing Name range is reported through HandleAppException and treated as a
                // single list.
                HandleAppException(new Exception("Price band property not found on sheet."));
                return false;
            }

            return SpreadsheetIOAPI.GetRowCount<PriceBandsExtDTO>(x => x.Name) > 1;
        }

        private void HandleNoStockItemFound()
        {
            var ex1 = new Exception("Stock Item range not found on the sheet." + Environment.NewLine + "Is the template you are using compatible with the option set for side-by-side?  (Click help for more info)");
            ex1.Data.Add("HelpPage", "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/price-bands-single-and-side-by-side");
            HandleAppException(ex1);
        }

        private bool IsKeyRangeExist(bool isSideBySide)
        {
            // Each layout needs its own stock item code range: PriceBandsBaseDTO for side-by-side
            // and PriceBandsDetailDTO for the single list.
            var rangeGroupStatus = RangeGroupStatusCache.GetData();

            if (isSideBySide && !rangeGroupStatus.StatusList.Contains("PriceBandsBaseDTO.StockItemCode"))
            {
                HandleNoStockItemFound();
                return false;
            }

            if (!isSideBySide && !rangeGroupStatus.StatusList.Contains("PriceBandsDetailDTO.StockItemCode"))
            {
                HandleNoStockItemFound();
                return false;
            }

            return true;
        }

        public override List<ErrorMessageDTO> ValidateBatch()
        {
            var isSideBySide = OptionsConfigurationService.GetBooleanValue("UsePriceBandSideBySide");

            // Earlier validation results are cleared before the key-range check, so they are gone
            // even when validation stops early.
            EventPublisher.Publish(new ValidationResultsClearEvent());

            if (!IsKeyRangeExist(isSideBySide))
            {
                // Returns null rather than an empty list when the key range is missing; the error
                // has already been reported.
                return null;
            }

            // The flag must be set before base.ValidateBatch runs so the service knows it is only
            // checking and not committing.
            _priceBandsExceleratorService.IsValidationMode = true;

            return base.ValidateBatch();
        }

        public override IMainBusinessObject SaveBatch()
        {
            var isSideBySide = OptionsConfigurationService.GetBooleanValue("UsePriceBandSideBySide");
            
            EventPublisher.Publish(new ValidationResultsClearEvent());

            if (!IsKeyRangeExist(isSideBySide))
            {
                return null;
            }

            // Clearing the flag before base.SaveBatch runs matters because a previous
            // ValidateBatch may have left it set.
            _priceBandsExceleratorService.IsValidationMode = false;
            return base.SaveBatch();
        }

        public void PrintPriceBookItemPricesPriceBandsReport()
        {
            InternalPrint();
        }

        protected virtual void InternalPrint()
        {
            // Printing only goes ahead when every range passes validation.
            if (ValidateRanges().Any())
            {
                return;
            }

            ItemPrint.PrintItems();
        }

        protected override string OptionsHelpPage
        {
            get
            {
                return "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/price-bands-options";
            }
        }

        protected override string SaveHelpPage
        {
            get
            {
                return "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/price-bands-introduction";
            }
        }
    }
}
