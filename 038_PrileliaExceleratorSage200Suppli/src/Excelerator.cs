/*
 * Downloads supplier stock item price lists into spreadsheet rows, and also opens the delete
 * dialog and builds the post results for the supplier price list workbook. Two public entry points
 * build fetch requests: one from the suppliers and stock codes already on the sheet, one from a
 * supplier browse selection. Both pass the requests to a shared routine that calls the price list
 * API and writes each returned supplier and its stock items row by row. Row positions travel
 * through ref parameters, so a supplier and its items fill consecutive rows unless a nonzero
 * SourceId pins them to a given row.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.DTO.Base.Core;
using Microsoft.VisualBasic.CompilerServices;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PriceList;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Excelerator.Sage200.UI.SupplierPriceList;
using System.Linq.Expressions;
using Prilelia.Sage200.Finance.Types.PriceList;
using Prilelia.Wpf.ViewModels;
using Prilelia.Excelerator.Types.Events;

namespace Prilelia.Excelerator.Sage200.SupplierPriceList
{
    public class Excelerator : S200ExceleratorBase
    {
        /// <summary>
        /// Browse used to pick suppliers for a full download; its view model supplies the selected
        /// rows, the download mode and the option that decides the starting row.
        /// </summary>
        private readonly SuppliersBrowse _supplierBrowse;
        /// <summary>
        /// Same object as the base BusinessAPI, cast once in the constructor so every download uses
        /// the supplier price list operations.
        /// </summary>
        private readonly ISupplierPriceListAPI _supplierPriceListApi;

        public Excelerator(IS200ExceleratorBaseServiceAggregate serviceAggregate, SuppliersBrowse suppliersBrowse)
            : base(serviceAggregate)
        {
            // The cast throws if the base API is not a supplier price list API, so a mismatched
            // setup fails at construction rather than at the first download.
            _supplierPriceListApi = (ISupplierPriceListAPI)BusinessAPI;
            _supplierBrowse = suppliersBrowse;
            _supplierBrowse.HelpPage = "https://help.prilelia.co.uk/articles/#!sage-200-excelerator-online-help-publication/downloading-supplier-price-lists";
        }

        protected override string HelpFileName
        {
            get { return "https://help.prilelia.co.uk/articles/#!sage-200-excelerator-online-help-publication/suppliers-price-list-introduction"; }
        }

        protected override string SaveHelpPage
        {
            get { return "https://help.prilelia.co.uk/articles/#!sage-200-excelerator-online-help-publication/saving-and-amending-supplier-price-lists"; }
        }

        protected override string ProgramName
        {
            get { return "Sage200 Suppliers Price List Excelerator"; }
        }

        /// <summary>
        /// Builds one fetch request per selected browse row, taking the account reference from the
        /// first column of that row's list.
        /// </summary>
        private void InternalDownloadSupplierStockItemsVM(BasicBrowseViewModel vm, int idx)
        {
            var suppliersStockItemsFetchDTOs = vm.FullSelectedData.Select(f => new SupplierStockItemsFetchDTO { AccountReference = ((List<object>)f)[0].ToString() }).ToList();
            // Example: in download mode with multi-selection off the start row is 1; with it on
            // the browse derives the row from the clear option; outside download mode the browse's
            // current Index is used.
            var startingIdx = vm.IsDownload == true ? vm.IsMultiSelectionAllowed == false ? 1 : _supplierBrowse.GetStartingPoint(vm.DownloadClearOption) : _supplierBrowse.Index;
            InternalDownloadSupplierStockItems(vm.IsDownload, suppliersStockItemsFetchDTOs, false, startingIdx);
        }

        /// <summary>
        /// With replaceExisting false, each supplier goes to the next row whose account reference
        /// cell is blank, searching from startIdx. With true, rows are written in sequence from
        /// startIdx whatever they hold.
        /// </summary>
        private void InternalDownloadSupplierStockItems(bool isFromDownload, List<SupplierStockItemsFetchDTO> suppliersStockItemsFetchDTOs, bool replaceExisting, int startIdx)
        {
            // numSheets is the row count of the account reference range, or 0 when the sheet has
            // no such range, in which case a start row of 1 triggers the not-enough-rows message
            // on the first result.
            int numSheets = 0;
            if (RangeGroupStatusCache.GetData().PropertyExists<SupplierPriceListDTO>(x => x.AccountReference))
            {
                numSheets = SpreadsheetIOAPI.GetRowCount<SupplierPriceListDTO>(x => x.AccountReference);
            }
            try
            {
                // rowIndex carries over from one supplier to the next, because each populate call
                // leaves it just past the rows it wrote.
                int rowIndex = startIdx;
                // The flag is cleared in the finally block, so an exception from the API or from a
                // write does not leave it switched on.
                SpreadsheetIOAPI.PutValueInDownloadRange = true;
                foreach (SupplierPriceListDTO supplierStockItemList in _supplierPriceListApi.GetSupplierStockItems(suppliersStockItemsFetchDTOs))
                {
                    if (startIdx > numSheets)
                    {
                        // The message is shown once and the loop stops; suppliers written before
                        // this point stay on the sheet.
                        EventPublisher.Publish(new DisplayConfirmationEvent("There are not enough stock code rows to download stock item(s)", "Not enough rows..."));
                        break;
                    }
                    else
                    {
                        if (replaceExisting == false)
                        {
                            // Example: start row 2, rows 2 and 3 already hold account references,
                            // row 4 is blank, so the search stops at row 4. If no blank row
                            // exists, rowIndex ends at numSheets + 1.
                            while (rowIndex <= numSheets && !string.IsNullOrWhiteSpace(Conversions.ToString(SpreadsheetIOAPI.GetValue<SupplierPriceListDTO>(rowIndex, x => x.AccountReference))))
                            {
                                // The supplier is held back until a blank row is found, so it
                                // is tried against the following row.
                                rowIndex = rowIndex + 1;
                            }
                            PopulateSupplierStockItems(supplierStockItemList, ref rowIndex);
                        }
                        else
                        {
                            // Replace mode writes at the current rowIndex even when the row
                            // already holds data, unless the result's SourceId redirects it.
                            PopulateSupplierStockItems(supplierStockItemList, ref rowIndex);
                        }
                    }
                }
            }
            finally
            {
                SpreadsheetIOAPI.PutValueInDownloadRange = false;
            }
        }

        /// <summary>
        /// Writes the supplier's account reference, short name and name on one row, then its stock
        /// items beginning on that same row.
        /// </summary>
        private void PopulateSupplierStockItems(SupplierPriceListDTO supplierStockItemList, ref int rowIndex)
        {
            // A nonzero SourceId moves the write to that row, and zero keeps the running position.
            // Example: rowIndex 5 with SourceId 3 writes the supplier at row 3, and its items
            // continue from row 3.
            rowIndex = (Conversions.ToInteger(supplierStockItemList.SourceId) == 0) ? rowIndex : Conversions.ToInteger(supplierStockItemList.SourceId);
            SpreadsheetIOAPI.PutValue<SupplierPriceListDTO>(rowIndex, x => x.AccountReference, supplierStockItemList.AccountReference);
            SpreadsheetIOAPI.PutValue<SupplierPriceListDTO>(rowIndex, x => x.ShortName, supplierStockItemList.ShortName);
            SpreadsheetIOAPI.PutValue<SupplierPriceListDTO>(rowIndex, x => x.Name, supplierStockItemList.Name);

            // Passing rowIndex by ref lets the stock items share the supplier's row and hands the
            // caller the next free row afterwards.
            PopulateStockItem(supplierStockItemList, ref rowIndex);
        }

        /// <summary>
        /// Each stock item takes its own row and rowIndex moves on by one after each, while a
        /// supplier with no items still uses one row. Example: a supplier at row 4 with three items
        /// fills rows 4 to 6 and leaves rowIndex at 7; with none it leaves 5.
        /// </summary>
        private void PopulateStockItem(SupplierPriceListDTO stockItems, ref int rowIndex)
        {
            if (stockItems.StockItemSupplierList.Count == 0)
            {
                rowIndex = rowIndex + 1;
            }
            else
            {
                foreach (StockItemSupplierDTO stockItem in stockItems.StockItemSupplierList)
                {
                    // Same SourceId rule as the supplier row: a pinned item is written at its own
                    // row, and the next item follows directly after it.
                    rowIndex = (Conversions.ToInteger(stockItem.SourceId) == 0) ? rowIndex : Conversions.ToInteger(stockItem.SourceId);
                    SpreadsheetIOAPI.PutValue<StockItemSupplierDTO>(rowIndex, x => x.StockItemCode, stockItem.StockItemCode);
                    SpreadsheetIOAPI.PutValue<StockItemSupplierDTO>(rowIndex, x => x.StockName, stockItem.StockName);
                    SpreadsheetIOAPI.PutValue<StockItemSupplierDTO>(rowIndex, x => x.SupplierStockCode, stockItem.SupplierStockCode);
                    // Numeric values are cast to double? before they are written; text and date
                    // values are passed as they are.
                    SpreadsheetIOAPI.PutValue<StockItemSupplierDTO>(rowIndex, x => x.LeadTime, (double?)stockItem.LeadTime);
                    SpreadsheetIOAPI.PutValue<StockItemSupplierDTO>(rowIndex, x => x.UsualOrderQuantity, (double?)stockItem.UsualOrderQuantity);
                    SpreadsheetIOAPI.PutValue<StockItemSupplierDTO>(rowIndex, x => x.MinimumOrderQuantity, (double?)stockItem.MinimumOrderQuantity);
                    SpreadsheetIOAPI.PutValue<StockItemSupplierDTO>(rowIndex, x => x.ListPrice, (double?)stockItem.ListPrice);

                    SpreadsheetIOAPI.PutValue<StockItemSupplierDTO>(rowIndex, x => x.ListPriceExpiryDate, stockItem.ListPriceExpiryDate);
                    SpreadsheetIOAPI.PutValue<StockItemSupplierDTO>(rowIndex, x => x.PriceSource, stockItem.PriceSource);
                    SpreadsheetIOAPI.PutValue<StockItemSupplierDTO>(rowIndex, x => x.LandedCostsPercentage, (double?)stockItem.LandedCostsPercentage);
                    SpreadsheetIOAPI.PutValue<StockItemSupplierDTO>(rowIndex, x => x.LandedCostsValue, (double?)stockItem.LandedCostsValue);
                    SpreadsheetIOAPI.PutValue<StockItemSupplierDTO>(rowIndex, x => x.LeadTimeUnit, stockItem.LeadTimeUnit);
                    // Order history figures come from each item's nested OrderHistory object and
                    // go on the same row as the item.
                    SpreadsheetIOAPI.PutValue<StockItemSupplierDTO>(rowIndex, x => x.OrderHistory.QuantityYearToDate, (double?)stockItem.OrderHistory.QuantityYearToDate);
                    SpreadsheetIOAPI.PutValue<StockItemSupplierDTO>(rowIndex, x => x.OrderHistory.ValueYearToDate, (double?)stockItem.OrderHistory.ValueYearToDate);
                    SpreadsheetIOAPI.PutValue<StockItemSupplierDTO>(rowIndex, x => x.OrderHistory.LastOrderPrice, (double?)stockItem.OrderHistory.LastOrderPrice);

                    SpreadsheetIOAPI.PutValue<StockItemSupplierDTO>(rowIndex, x => x.OrderHistory.LastOrderQuantity, (double?)stockItem.OrderHistory.LastOrderQuantity);
                    SpreadsheetIOAPI.PutValue<StockItemSupplierDTO>(rowIndex, x => x.OrderHistory.LastOrderDate, stockItem.OrderHistory.LastOrderDate);
                    SpreadsheetIOAPI.PutValue<StockItemSupplierDTO>(rowIndex, x => x.OrderHistory.CurrentlyOnOrder, (double?)stockItem.OrderHistory.CurrentlyOnOrder);
                    rowIndex = rowIndex + 1;
                }
            }
        }

        /// <summary>
        /// return a single reference used to as the post filename.
        /// </summary>
        protected override string GetReference(IMainBusinessObject dto)
        {
            // The cast assumes the posted object is a supplier price list batch. An empty batch
            // gives an empty reference; otherwise the file is named after the first supplier only,
            // even when the batch holds several.
            if (((SupplierPriceListBaseDTO)dto).SuppliersPriceList.Count == 0)
            {
                return string.Empty;
            }
            return ((SupplierPriceListBaseDTO)dto).SuppliersPriceList[0].AccountReference;
        }

        protected override bool AllowToSaveFileAfterPost
        {
            get { return true; }
        }

        protected override string PopulateHelpPage
        {
            get
            {
                return "https://help.prilelia.co.uk/articles/#!sage-200-excelerator-online-help-publication/downloading-supplier-price-lists";
            }
        }

        /// <summary>
        /// Refreshes prices for the suppliers and stock codes already on the sheet, overwriting
        /// their rows. Steps run in order: permission check, range validation, user confirmation,
        /// progress display, then loading the sheet.
        /// </summary>
        public void DownloadSupplierOnSheetStockItems()
        {
            // The permission check publishes an error and returns before the sheet is read or any
            // prompt is shown.
            if (_supplierPriceListApi.CanEnquire() == false)
            {
                var errorEvent = new BusinessErrorEvent($"You cannot download supplier stock item price(s) because this feature is disabled in Sage. Please contact Sage Administrator. ", "");
                EventPublisher.Publish(errorEvent);
                return;
            }
            try
            {
                // A non-empty validation result ends the method before the confirmation prompt,
                // and nothing is written.
                if (ValidateRanges().Any())
                {
                    return;
                }
                if (!DisplayYesNoConfirmation($"Please confirm that you want to populate. {Environment.NewLine } This may overwrite entered values.", PopulateHelpPage))
                    return;
                ShowProgress(string.Empty);

                // LoadSheet reads the whole sheet into one batch whose suppliers each carry their
                // stock item rows.
                var batchDTO = (SupplierPriceListBaseDTO)ExceleratorServicesBase.LoadSheet();

                if (batchDTO.SuppliersPriceList.Count == 0)
                {
                    EventPublisher.Publish(new AlertEvent("No stock code(s) exists on the sheet to populate.", PopulateHelpPage));
                    return;
                }
                // A blank stock item code falls back to the supplier stock code. Example:
                // StockItemCode empty and SupplierStockCode "AB1" sends "AB1". SourceIds are sent
                // as well, and any result with a nonzero SourceId is written to that row.
                var suppliersStockItemsFetchDTOs = batchDTO.SuppliersPriceList.Select(item =>
                    new SupplierStockItemsFetchDTO
                    {
                        AccountReference = item.AccountReference,
                        SourceId = Conversions.ToInteger(item.SourceId),
                        StockOrSupplierStockCodes = item.StockItemSupplierList.Select(f => new StockItemFetchDTO
                        {
                            StockCode = string.IsNullOrWhiteSpace(f.StockItemCode) ? f.SupplierStockCode : f.StockItemCode,
                            SourceId = Conversions.ToInteger(f.SourceId)
                        }).ToList()
                    }).ToList();

                // Replace mode from row 1, so rows already on the sheet are overwritten instead of
                // being skipped in search of blank ones.
                InternalDownloadSupplierStockItems(false, suppliersStockItemsFetchDTOs, true, 1);

            }
            catch (Exception exp)
            {
                // Any exception from loading, fetching or writing goes to the base handler and is
                // not rethrown to the caller.
                HandleAppException(exp);
            }

        }
        /// <summary>
        /// Downloads all stock items for the suppliers chosen in the browse. Unlike the on-sheet
        /// path, it asks for no confirmation and has no exception handler of its own.
        /// </summary>
        public void DownloadSupplierAllStockItems()
        {
            if (_supplierPriceListApi.CanEnquire() == false)
            {
                var errorEvent = new BusinessErrorEvent($"You cannot download supplier stock item price(s) because this feature is disabled in Sage. Please contact Sage Administrator. ", "");
                EventPublisher.Publish(errorEvent);
                return;
            }
            if (ValidateRanges().Any())
            {
                return;
            }
            _supplierBrowse.IsDownload = true;
            // Multi-selection is offered only when the account reference range has more than one
            // row. Example: a one-row range gives single selection, so the start row below is 1.
            _supplierBrowse.UseMultiSelection = SpreadsheetIOAPI.GetRowCount<SupplierPriceListDTO>(x => x.AccountReference) > 1;
            _supplierBrowse.IsFastEntry = false;
            _supplierBrowse.EnteredValue = string.Empty;
            // A null result from BrowseData skips the download, so nothing is fetched or written.
            if (_supplierBrowse.BrowseData() != null)
            {
                var vm = _supplierBrowse.ViewModel;

                var suppliersStockItemsFetchDTOs = vm.FullSelectedData.Select(f => new SupplierStockItemsFetchDTO { AccountReference = ((List<object>)f)[0].ToString() }).ToList();
                var startingIdx = vm.IsMultiSelectionAllowed == false ? 1 : _supplierBrowse.GetStartingPoint(vm.DownloadClearOption);
                // replaceExisting false, so the chosen suppliers fill blank account rows from the
                // starting row onward.
                InternalDownloadSupplierStockItems(vm.IsDownload, suppliersStockItemsFetchDTOs, false, startingIdx);
            }
        }

        /// <summary>
        /// Opens the delete dialog through an event. An account is filled in only when the account
        /// reference range is exactly one row; otherwise it stays empty.
        /// </summary>
        public void DeletePriceListItem()
        {
            if (ValidateRanges().Any())
            {
                return;
            }
            var account = string.Empty;
            if (RangeGroupStatusCache.GetData().PropertyExists<SupplierPriceListDTO>(x => x.AccountReference))
            {
                if (RangeGroupStatusCache.GetData().StatusList.Item<SupplierPriceListDTO>(x => x.AccountReference).RangeSize == 1)
                {
                    // Row 1 is the only row in that case, so its account reference is read as a
                    // string.
                    account = SpreadsheetIOAPI.GetValue<string, SupplierPriceListDTO>(1, x => x.AccountReference);
                }
            }
            var svm = new DeleteSupplierPriceListVM(_supplierPriceListApi, account, EventPublisher) { HelpPage = "https://help.prilelia.co.uk/articles/#!sage-200-excelerator-online-help-publication/suppliers-price-list-delete" };
            EventPublisher.Publish(new SupplierPriceListDeleteEvent(svm));
        }

        /// <summary>
        /// After a save only the progress display is hidden; the sheet is not rewritten with the
        /// saved data.
        /// </summary>
        protected override void UpdateSheetAfterSave(IMainBusinessObject batchDTO)
        {
            HideProgress();
        }

        /// <summary>
        /// Creates result list post event using base generic method
        /// </summary>
        protected override ResultsEvent CreateResultsListViewModelHelper(IMainBusinessObject result, bool isSaved)
        {
            // The results list has a single Account Reference column, and rows the post ignored
            // show a marker text in place of their account.
            return base.CreateResultsListViewModelHelper<SupplierPriceListDTO>(result, dto =>
            {
                var account = dto.IsIgnored ? "Ignored(not saved)" : dto.AccountReference;
                return new List<string> { account };
            }, new List<string> { "Account Reference" }, "Price List", isSaved);
        }
    }
}
