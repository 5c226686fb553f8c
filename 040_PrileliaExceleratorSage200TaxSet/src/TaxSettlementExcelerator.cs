/*
 * Downloads a customer's outstanding items into a spreadsheet for tax settlement credit notes,
 * runs auto allocation on them and builds the list of results shown after a save.
 * DownloadAllocation sets up the shared customer browse, and its selection callback calls
 * InternalDownloadTradersAllocation. That method gets outstanding items from the credit note API
 * and writes one header row per account followed by its detail rows. AutoAllocate reads the sheet
 * into a DTO, sends it to the same API and writes each returned allocated amount back to the row
 * given by its SourceId. Errors in the public entry points are reported through HandleAppException
 * and are not rethrown.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Exceptions;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote;
using Prilelia.Sage200.Finance.Types.SalesLedger.TaxSettlementCreditNote;
using Microsoft.VisualBasic.CompilerServices;

namespace Prilelia.Excelerator.Sage200.TaxSettlement
{
    public class TaxSettlementExcelerator : S200ExceleratorBase
    {
        /// <summary>
        /// Set in the constructor by casting the base class's BusinessAPI, so the cast throws if
        /// that API is of another type.
        /// </summary>
        private ITaxSettlementCreditNoteAPI _taxSettlementCreditNoteApi;
        private CustomersBrowse _taxSettlementCustomersBrowse;

        public TaxSettlementExcelerator(IS200ExceleratorBaseServiceAggregate serviceAggregate, CustomersBrowse taxSettlementCustomersBrowse) : base(serviceAggregate)
        {
            _taxSettlementCreditNoteApi = (ITaxSettlementCreditNoteAPI)BusinessAPI;
            _taxSettlementCustomersBrowse = taxSettlementCustomersBrowse ?? throw new ArgumentNullException(nameof(taxSettlementCustomersBrowse));
        }

        protected override string HelpFileName => "TaxSettlementCreditNote.html";
        protected override string ProgramName => "Sage200TaxSettlementCreditNote";

        /// <summary>
        /// Uses the first trader allocation's reference as the batch reference, or an empty string
        /// when the list is empty. Expects a TaxSettlementCreditNoteBaseDTO, otherwise the cast
        /// throws.
        /// </summary>
        protected override string GetReference(IMainBusinessObject dto)
        {
            TaxSettlementCreditNoteBaseDTO batchDTO = (TaxSettlementCreditNoteBaseDTO)dto;
            if (batchDTO.TraderAllocationList.Count > 0)
            {
                return batchDTO.TraderAllocationList[0].Reference;
            }
            return string.Empty;
        }

        public void DownloadAllocation()
        {
            try
            {
                // If any range fails validation, the browse is not opened.
                if (ValidateRanges().Any())
                {
                    return;
                }

                // On selection, each selected row gives the value in the visible column named
                // "CustomerAccountNumber", turned into a string. The list of values and the
                // browse's IsDownload flag are passed on to the download.
                _taxSettlementCustomersBrowse.OnSelectedMethodToInvoke = (vm, idx) =>
                {
                    InternalDownloadTradersAllocation(vm.IsDownload , vm.SelectedData.Select(x => Conversions.ToString(((IList)x)[vm.CurrentVisibleFields.IndexOf("CustomerAccountNumber")])).ToList());
                };
                // Multi-selection is offered only when the sheet's Account column row count is
                // above 1.
                _taxSettlementCustomersBrowse.UseMultiSelectionDelegate = () => SpreadsheetIOAPI.GetRowCount<TaxSettlementAccountDTO>(x => x.Account) > 1;
                // Marks the call as a download, so the callback starts writing at row 1 and does
                // not depend on the DownloadOnAccountSelection option.
                _taxSettlementCustomersBrowse.IsDownload = true;
                _taxSettlementCustomersBrowse.EnteredValue = string.Empty;
                // The browse gets the sheet, cache and event dependencies before DisplayBrowse
                // uses them.
                _taxSettlementCustomersBrowse.SetBrowseDependencies(SpreadsheetIOAPI, RangeGroupStatusCache, EventPublisher);
                _taxSettlementCustomersBrowse.IsFastEntry = false;
                _taxSettlementCustomersBrowse?.DisplayBrowse();
            }
            catch (Exception exception)
            {
                HandleAppException(exception);
            }
        }

        public void AutoAllocate()
        {
            try
            {
                // If the user declines, nothing is validated, loaded or written.
                if (DisplayYesNoConfirmation("Do you want to continue with Auto Allocation?"))
                {
                    if (ValidateRanges().Any())
                    {
                        return;
                    }
                    MainBusinessDTO batchDTO = ExceleratorServicesBase.LoadSheet();
                    ShowProgress("Auto allocating Ledger...");
                    // LoadSheet may return null, and then the user gets an alert and the API is
                    // not called.
                    if (batchDTO != null)
                    {
                        // Flattens the allocation detail lines of every trader allocation in the
                        // API's result into one sequence.
                        IEnumerable<AllocationDetailDTO> result = ((TaxSettlementCreditNoteBaseDTO)_taxSettlementCreditNoteApi.AutoAllocate(batchDTO)).TraderAllocationList
                            .SelectMany(allocationdto => allocationdto.AllocationDetails.Cast<AllocationDetailDTO>());
                        foreach (var dto in result)
                        {
                            // SourceId holds the sheet row of the detail line;
                            // Conversions.ToInteger throws if it is not numeric.
                            SpreadsheetIOAPI.PutValue<TaxSettlementDetailDTO>(Conversions.ToInteger(dto.SourceId), x => x.AllocateAmount, (double?)dto.AllocateAmount);
                        }
                    }
                    else
                    {
                        HideProgress();
                        HandleAlert("No data found");
                    }
                }
                    
            }
            catch (Exception exception)
            {
                // The progress display is hidden here before the error is shown, and again in
                // finally.
                HideProgress();
                HandleAppException(exception);
            }
            finally
            {
                HideProgress();
            }
        }

        /// <summary>
        /// Nothing is written back to the sheet after a save.
        /// </summary>
        protected override void UpdateSheetAfterSave(IMainBusinessObject batchDTO)
        {
          
        }

        /// <summary>
        /// Returns true when a download ran, including when no items came back, and false when it
        /// was skipped or failed. The items in suppliers must be strings for the cast below to
        /// succeed.
        /// </summary>
        public bool InternalDownloadTradersAllocation(bool fromDownload, IList suppliers)
        {
            try
            {
                // Account selection without the download flag fills the sheet only when the
                // DownloadOnAccountSelection option is on.
                if (fromDownload || OptionsConfigurationService.GetBooleanValue("DownloadOnAccountSelection"))
                {
                    var suppliersList = new List<string>((IEnumerable<string>)suppliers);
                    ShowProgress("Getting data...");

                    // The DownloadTolerance option is passed to the API with the account list.
                    List<TaxSettlementAccountDTO> detailsToPutList = _taxSettlementCreditNoteApi.GetOutStandingItems(suppliersList, OptionsConfigurationService.GetDoubleValue("DownloadTolerance")).Cast<TaxSettlementAccountDTO>().ToList();

                    // An empty result returns true without changing the sheet.
                    if (detailsToPutList == null || detailsToPutList.Count == 0)
                    {
                        return true;
                    }

                    // A download starts at row 1; a selection from the browse starts at
                    // OffsetInBrowseRange.
                    int currentRowIndex = fromDownload ? 1 : OffsetInBrowseRange;
                    // The Reference column's row count is the limit. For example, with a limit of
                    // 10 and 12 detail lines starting at row 1, rows 1 to 10 are written, then row
                    // 11 throws. The exception reports 12 and 10, and the rows already written
                    // stay in the sheet.
                    int highestRow = SpreadsheetIOAPI.GetRowCount<TaxSettlementDetailDTO>(x => x.Reference);
                    var rowCount = detailsToPutList.Sum(x => x.AllocationDetails.Count);

                    ShowProgress("Putting data...");

                    foreach (TaxSettlementAccountDTO allocation in detailsToPutList)
                    {
                        // PopulateHeader does not move the row index, so each account's fields
                        // share a row with its first detail line. The next account starts on the
                        // row after the last detail of the one before.
                        PopulateHeader(ref currentRowIndex, allocation);

                        foreach (TaxSettlementDetailDTO allocationDetailDTO in allocation.AllocationDetails)
                        {
                            if (currentRowIndex > highestRow)
                            {
                                throw new ExceleratorDataExceedsRangeSizeException(rowCount, highestRow);
                            }
                            PopulateAllocationDetails(ref currentRowIndex, allocationDetailDTO);
                            currentRowIndex++;
                        }
                    }
                    return true;
                }

                // Reached when neither the download flag nor the option is set.
                return false; ;
            }
            catch (Exception exception)
            {
                HideProgress();
                HandleAppException(exception);
                return false;
            }
            finally
            {
                HideProgress();
            }
        }

        /// <summary>
        /// Writes the account's short name, account and name into the account columns of the given
        /// row.
        /// </summary>
        protected void PopulateHeader(ref int rowIndex, TaxSettlementAccountDTO allocation)
        {
            SpreadsheetIOAPI.PutValue<TaxSettlementAccountDTO>(rowIndex, x => x.ShortName, allocation.ShortName);
            SpreadsheetIOAPI.PutValue<TaxSettlementAccountDTO>(rowIndex, x => x.Account, allocation.Account);
            SpreadsheetIOAPI.PutValue<TaxSettlementAccountDTO>(rowIndex, x => x.Name, allocation.Name);
            SpreadsheetIOAPI.PutValue<TaxSettlementAccountDTO>(rowIndex, x => x.ShortName, allocation.ShortName);
        }

        /// <summary>
        /// Writes every detail field into the detail columns of one row. Monetary values are sent
        /// as nullable doubles.
        /// </summary>
        protected virtual void PopulateAllocationDetails(ref int rowIndex, TaxSettlementDetailDTO allocation)
        {
            SpreadsheetIOAPI.PutValue<TaxSettlementDetailDTO>(rowIndex, x => x.Reference, allocation.Reference);
            SpreadsheetIOAPI.PutValue<TaxSettlementDetailDTO>(rowIndex, x => x.Type, allocation.Type);
            SpreadsheetIOAPI.PutValue<TaxSettlementDetailDTO>(rowIndex, x => x.TransactionDate, allocation.TransactionDate);
            SpreadsheetIOAPI.PutValue<TaxSettlementDetailDTO>(rowIndex, x => x.DueDate, allocation.DueDate);
            SpreadsheetIOAPI.PutValue<TaxSettlementDetailDTO>(rowIndex, x => x.SecondReference, allocation.SecondReference);
            SpreadsheetIOAPI.PutValue<TaxSettlementDetailDTO>(rowIndex, x => x.Value, (double?)allocation.Value);
            SpreadsheetIOAPI.PutValue<TaxSettlementDetailDTO>(rowIndex, x => x.Outstanding, (double?)allocation.Outstanding);
            SpreadsheetIOAPI.PutValue<TaxSettlementDetailDTO>(rowIndex, x => x.Discount, (double?)allocation.Discount);
            SpreadsheetIOAPI.PutValue<TaxSettlementDetailDTO>(rowIndex, x => x.DiscountDue, allocation.DiscountDue);
            SpreadsheetIOAPI.PutValue<TaxSettlementDetailDTO>(rowIndex, x => x.AllocateAmount, (double?)allocation.AllocateAmount);
            SpreadsheetIOAPI.PutValue<TaxSettlementDetailDTO>(rowIndex, x => x.Query, allocation.Query);
            SpreadsheetIOAPI.PutValue<TaxSettlementDetailDTO>(rowIndex, x => x.Status, allocation.Status);
            SpreadsheetIOAPI.PutValue<TaxSettlementDetailDTO>(rowIndex, x => x.TaxDiscountAmount, allocation.TaxDiscountAmount); 
            // A null IsSettledImmediately is written as "N", the same as false.
            SpreadsheetIOAPI.PutValue<TaxSettlementDetailDTO>(rowIndex, x => x.IsSettledImmediately,
                allocation.IsSettledImmediately != null && allocation.IsSettledImmediately.Value ? "Y" : "N");
        }

        /// <summary>
        /// Builds the results list from the saved or failed object. Each account row shows its
        /// reference, or "Ignored(not saved)" when IsIgnored is set, then its account and second
        /// reference.
        /// </summary>
        protected override Prilelia.Excelerator.Types.Events.ResultsEvent CreateResultsListViewModelHelper(IMainBusinessObject result, bool isSaved)
        {
            IMainBusinessObject mainBusinessObject = result;
            Func<TaxSettlementAccountDTO, IList> generateRow = new Func<TaxSettlementAccountDTO, IList>(dto =>
            {
                string reference = dto.IsIgnored ? "Ignored(not saved)" : dto.Reference;
                return new List<string>() { reference, dto.Account, dto.SecondReference };
            });
            return CreateResultsListViewModelHelper<TaxSettlementAccountDTO>(mainBusinessObject, generateRow,
                new List<string>() { "Reference", "Reference", "Account" }, "2nd Reference", isSaved);
        }
    }
}
