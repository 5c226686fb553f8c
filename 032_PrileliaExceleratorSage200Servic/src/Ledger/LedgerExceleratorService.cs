/*
 * Moves ledger transactions between a spreadsheet and the finance API for a module chosen by a
 * subclass. Loading reads the sheet into a DTO tree and marks each header for duplicate-reference
 * checks according to two option flags. Downloading validates ranges, publishes a before-fetch
 * event that can cancel, fetches the selected transactions, optionally negates detail amounts on
 * credit-type documents, and writes them to the sheet inside bulk-processing events.
 * CopyDTOPartiallyToSheet writes a fixed set of totals and tax fields back to the rows named by
 * each header's and each line's SourceId. Subclasses supply the module type and any extra header
 * columns.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Types.Events;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Plugin;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Excelerator.Sage200.Types;

namespace Prilelia.Excelerator.Sage200.Services.Ledger
{
    /// <summary>
    /// TDetail needs a parameterless constructor so DownloadInvoices can add an empty detail line
    /// to each header when the sheet has no detail ranges.
    /// </summary>
    public abstract class LedgerExceleratorService<THeader, TDetail, TBase> : ExceleratorServicesBase where THeader: LedgerDTO
                                                                                                        where TDetail : LedgerDetailDTO, new()
                                                                                                        where TBase : LedgerBaseDTO
    {
        #region Constructors

        public LedgerExceleratorService(IExceleratorServicesBaseParams servicesBaseParams) : base(servicesBaseParams) { }


        #endregion

        #region internal Methods

        protected override MainBusinessDTO InternalLoadSheet()
        {
            var checkForDuplicateReference = OptionsConfigurationService.GetBooleanValue("CheckForDuplicateReference");
            var checkForDuplicateSecondReference = OptionsConfigurationService.GetBooleanValue("CheckForDuplicateSecondReference");
            var dto = SpreadsheetIOAPI.LoadSheet<TBase>();
            // Headers are only touched when at least one option is on; with both off they keep the
            // values the sheet load gave them.
            if (checkForDuplicateReference || checkForDuplicateSecondReference)
            {
                // Each child is cast to LedgerDTO, so a child of another type throws
                // InvalidCastException.
                foreach(LedgerDTO itemDTO in dto.Children)
                {
                    itemDTO.CheckReferenceInExistingTransactions = checkForDuplicateReference;
                    itemDTO.CheckSecondReferenceInExistingTransactions = checkForDuplicateSecondReference;
                }
            }
            return dto;
        }


        protected abstract void PopulateHeaderExtraDetails(int rowIndex, THeader header);

        protected abstract ModuleTypeEnum ModuleType { get; }

        // ReversedSign only used for Invoce/Credit notes
        public List<ErrorMessageDTO> DownloadInvoices(List<long> urns, ILedgerInvoiceAPI<THeader> ledgerAPI, bool dontdownloadControlAccountPostings, bool reverseSignOfCredits)
        {
            // Any range error returns the errors before an event is published or the sheet is
            // written.
            var rangeValidationErrors = RangeStatusValidator.ValidateRanges();
            if (rangeValidationErrors.Count > 0)
                return rangeValidationErrors;

            // Stays on for every write below until it is reset after the after-fetch event.
            SpreadsheetIOAPI.PutValueInDownloadRange = true;
            var downloadArg = new DownloadArgument {Parameters = new[] {urns}};

            EventPublisher.Publish(new BeforeFetchEvent(downloadArg));
            if (downloadArg.Cancel)
                return null;

            ShowProgress("Getting data...");
            bool detailRangesExist = RangeStatusFunctions.DetailRangesExist(ExcelMetaDataCache, RangeGroupStatusCache);
            // Example: with detail ranges present and dontdownloadControlAccountPostings true,
            // ForceGetNotControlAccountPostings is used; with no detail ranges,
            // DoNotGetNominalAnalysis is used whatever the flag says.
            var getTransactionNominalAnalysis = detailRangesExist ?
                (dontdownloadControlAccountPostings ?
                    GetTransactionNominalAnalysisEnum.ForceGetNotControlAccountPostings :
                    GetTransactionNominalAnalysisEnum.ForceGetNominalAnalysis) :
                GetTransactionNominalAnalysisEnum.DoNotGetNominalAnalysis;

            var invHeaders = ledgerAPI.GetSelectedTransactions(new ItemsGetDataArgs(urns, getTransactionNominalAnalysis)).ToList();

            // Add document lines placeholder on each transaction if this is header only
            if (!detailRangesExist)
            {
                foreach (var invHeader in invHeaders)
                {
                    invHeader.Children.AddChild(new TDetail());
                }
            }

            ShowProgress($"{invHeaders.Count} Found...");

            // go through all the Credit Notes in Invoice and reverse sign
            if (reverseSignOfCredits)
            {
                // In the SLInvoice module every document whose type is not Invoice counts as a
                // credit; in any other module the Invoice documents are the ones negated.
                Func<LedgerDTO, bool> IsCreditNoteDelegate =
                    item => ModuleType == ModuleTypeEnum.SLInvoice ? !IsInvoice(item) : IsInvoice(item);

                foreach (var invoice in invHeaders.Where(IsCreditNoteDelegate))
                {
                    // Only these four fields flip sign, so an Amount of 100 is written as -100
                    // while the header totals are left as fetched.
                    invoice.Children.Cast<LedgerDetailDTO>().ToList().ForEach(tr =>
                    {
                        ((LedgerDetailDTO) tr).Amount = -((LedgerDetailDTO) tr).Amount;
                        ((LedgerDetailDTO) tr).DiscountValue = -((LedgerDetailDTO) tr).DiscountValue;
                        ((LedgerDetailDTO) tr).TaxDiscountAmount = -((LedgerDetailDTO) tr).TaxDiscountAmount;
                        ((LedgerDetailDTO) tr).TaxValue = -((LedgerDetailDTO) tr).TaxValue;
                    });
                }
            }

            CopyInvoiceDTOToSheet(invHeaders);

            // The fetched headers are passed to after-fetch subscribers; a cancel here comes after
            // the sheet has already been written.
            downloadArg.Result = new[] { invHeaders };
            EventPublisher.Publish(new AfterFetchEvent(downloadArg));
            if (downloadArg.Cancel)
                return null;

            SpreadsheetIOAPI.PutValueInDownloadRange = false;

            HideProgress();
            // Success also returns null; only range validation returns a non-null list.
            return null;

        }
  
        private bool IsInvoice(LedgerDTO ledgerItem)
        {
            // Compares against the enum member's name, so the match is exact and case-sensitive.
            return ledgerItem.DocumentType == InvoiceDocumentTypeEnum.Invoice.ToString();
        }
       

        public void CopyInvoiceDTOToSheet(List<THeader> invHeaders)
        {
            // Bulk start and end events bracket the writes; the null-conditional call lets this
            // run with no publisher.
            EventPublisher?.Publish(new BulkSpreadsheetProcessingEvent(true));
            // Passed by ref so each header starts on the row where the previous header's writes
            // left it.
            var rowIndex = 1;
            foreach (var invHeader in invHeaders)
                SpreadsheetIOAPI.PutDTOToSheet(invHeader, ref rowIndex);

            EventPublisher?.Publish(new BulkSpreadsheetProcessingEvent(false));
        }

        public void CopyDTOPartiallyToSheet(List<THeader> plHeaders)
        {
            var rowIndex = 1;
            EventPublisher?.Publish(new BulkSpreadsheetProcessingEvent(true));

            foreach (var plHeader in plHeaders)
            {
                // SourceId is read as text; 0 maps to row 1 and 5 to row 5, while a null or
                // non-numeric SourceId makes int.Parse throw FormatException.
                rowIndex = int.Parse("" + plHeader.SourceId) == 0 ? 1 : int.Parse("" + plHeader.SourceId);

                SpreadsheetIOAPI.PutValue<THeader>(rowIndex, x => x.GrossValue, (double?) plHeader.GrossValue);
                SpreadsheetIOAPI.PutValue<THeader>(rowIndex, x => x.TaxAnalysisTotal, (double?) plHeader.TaxAnalysisTotal);
                SpreadsheetIOAPI.PutValue<THeader>(rowIndex, x => x.NominalAnalysisTotal, (double?) plHeader.NominalAnalysisTotal);
                SpreadsheetIOAPI.PutValue<THeader>(rowIndex, x => x.TaxValue, (double?) plHeader.TaxValue);
                SpreadsheetIOAPI.PutValue<THeader>(rowIndex, x => x.ExchangeRate, (double?) plHeader.ExchangeRate);
                SpreadsheetIOAPI.PutValue<THeader>(rowIndex, x => x.GoodsValue, (double?) plHeader.GoodsValue);
                SpreadsheetIOAPI.PutValue<THeader>(rowIndex, x => x.Discount, plHeader.Discount);

                SpreadsheetIOAPI.PutValue<THeader>(rowIndex, x => x.DiscountDays, (double?) plHeader.DiscountDays);
                SpreadsheetIOAPI.PutValue<THeader>(rowIndex, x => x.TaxDiscountAmount, (double?) plHeader.TaxDiscountAmount);
                SpreadsheetIOAPI.PutValue<THeader>(rowIndex, x => x.DiscountedInvoiceTotal, (double?) plHeader.DiscountedInvoiceTotal);

                // The subclass writes its own columns on the same row as the standard header
                // fields.
                PopulateHeaderExtraDetails(rowIndex, plHeader);

                // Each child is cast to TDetail, so a child of another type throws
                // InvalidCastException.
                foreach (TDetail plLine in plHeader.Children)
                {
                    // Unlike the header row, a line's SourceId of 0 is used as given rather than
                    // mapped to 1.
                    var line = int.Parse(""+plLine.SourceId);

                    // Tax and discount values are written only when present, so a null keeps the
                    // cell's existing value; the four tax fields after them are written even when
                    // null.
                    if (plLine.TaxValue != null)
                        SpreadsheetIOAPI.PutValue<TDetail>(line, x => x.TaxValue, (double?) plLine.TaxValue);
                    if (plLine.DiscountValue != null)
                        SpreadsheetIOAPI.PutValue<TDetail>(line, x => x.DiscountValue, (double?) plLine.DiscountValue);

                    SpreadsheetIOAPI.PutValue<TDetail>(line, x => x.TaxCode, plLine.TaxCode);
                    SpreadsheetIOAPI.PutValue<TDetail>(line, x => x.TaxCodeShort, (int?) plLine.TaxCodeShort);
                    SpreadsheetIOAPI.PutValue<TDetail>(line, x => x.TaxRate, plLine.TaxRate);
                    SpreadsheetIOAPI.PutValue<TDetail>(line, x => x.TaxDiscountAmount, (double?) plLine.TaxDiscountAmount);
                }

            }
            EventPublisher?.Publish(new BulkSpreadsheetProcessingEvent(false));
        }
        #endregion
    }
}
