/*
 * Connects a cash book receipts worksheet to a business API that calculates amounts, and writes
 * the results back into the sheet. CalculateValues loads the sheet into a batch DTO and sends it
 * to CalculatePrices. If no errors come back, PopulateData copies the computed header and detail
 * values into the rows they came from, located by each DTO's SourceId. UpdateSheetAfterSave runs
 * the same write-back after a save. Other members supply the results-list columns, the
 * cheque-number reference and the transaction label used by the base class.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Exceptions;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.Plugin;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.CashBook;

namespace Prilelia.Excelerator.Sage200.CBReceipts
{
    public class CBExceleratorBase<THeader, TDetail> : S200TransactionsExceleratorBase, IExClientPluginApi
        where THeader : CBCommonDTO
        where TDetail : CBReceiptDetailDTO
    {
        /// <summary>
        /// Set once in the constructor by an `as` cast of BusinessAPI, so it is null when that API
        /// does not implement ICBReceiptsAPI.
        /// </summary>
        private ICBReceiptsAPI _cbReceiptsAPI;

        protected override string SaveHelpPage
        {
            get { return "https://help.example/articles/#!sage-200-excelerator-online-help-publication/cashbook-receipts-saving"; }
        }
        // Function Options Override
        protected override string OptionsHelpPage
        {
            get { return "https://help.example/articles/#!sage-200-excelerator-online-help-publication/cb-receipts-options"; }
        }
        // Calculate Help Page Override
        protected override string CalculateValuesHelpPage
        {
            get { return "https://help.example/articles/#!sage-200-excelerator-online-help-publication/cashbook-receipts-calculate-values"; }
        }

        public CBExceleratorBase(IS200ExceleratorBaseServiceAggregate serviceAggregate)
            : base(serviceAggregate)
        {
            _cbReceiptsAPI = BusinessAPI as ICBReceiptsAPI;
        }

        /// <summary>
        /// Walks two levels, headers under the batch and detail lines under each header. Every
        /// value is written to the sheet row given by the DTO's SourceId cast to int. Detail lines
        /// are written before their header's totals.
        /// </summary>
        private void PopulateData(IMainBusinessObject batchDTO)
        {
            foreach (CBCommonDTO child in batchDTO.Children)
            {
                foreach (CBReceiptDetailDTO detail in child.Children)
                {
                    SpreadsheetIOAPI.PutValue<TDetail>((int)detail.SourceId, x => x.Reference, detail.Reference);
                    SpreadsheetIOAPI.PutValue<TDetail>((int)detail.SourceId, x => x.Description, detail.Description);
                    // Tax columns are written only for vatable headers. For a non-vatable header
                    // the user's tax cells are left untouched.
                    if (child.IsNonVatable == false)
                    {
                        SpreadsheetIOAPI.PutValue<TDetail>((int)detail.SourceId, x => (object)x.TaxAmount, (double) detail.TaxAmount);
                        SpreadsheetIOAPI.PutValue<TDetail>((int)detail.SourceId, x => x.TaxCode, detail.TaxCode);
                        SpreadsheetIOAPI.PutValue<TDetail>((int)detail.SourceId, x => (object)x.TaxCodeShort, detail.TaxCodeShort == null ? null : detail.TaxCodeShort.ToString());
                        SpreadsheetIOAPI.PutValue<TDetail>((int)detail.SourceId, x => x.TaxRate, detail.TaxRate);
                    }

                    // Null and zero are both skipped. A calculated goods amount of 0 therefore
                    // leaves whatever the cell already holds instead of blanking it.
                    if (detail.GoodsAmount != null)
                    {
                        if (detail.GoodsAmount != 0)
                        {
                            SpreadsheetIOAPI.PutValue<TDetail>((int)detail.SourceId, x => (object)x.GoodsAmount, detail.GoodsAmount == null ? null : (double?)detail.GoodsAmount);
                        }
                    }

                    if (detail.GrossAmount != null)
                    {
                        if (detail.GrossAmount != 0)
                        {
                            SpreadsheetIOAPI.PutValue<TDetail>((int)detail.SourceId, x => (object)x.GrossAmount, detail.GrossAmount == null ? null : (double?)detail.GrossAmount);
                        }
                    }
                }

                if (child.IsNonVatable == false)
                {
                    if (child.TaxAmount != null)
                    {
                        SpreadsheetIOAPI.PutValue<THeader>((int)child.SourceId, x => (object)x.TaxAmount, (double) child.TaxAmount);
                    }
                }

                if (child.GoodsAmount != null)
                {
                    if (child.GoodsAmount != 0)
                    {
                        SpreadsheetIOAPI.PutValue<THeader>((int)child.SourceId, x => (object)x.GoodsAmount, child.GoodsAmount == null ? null : (double?)child.GoodsAmount);
                    }
                }

                if (child.ChequeAmount != null)
                {
                    if (child.ChequeAmount != 0)
                    {
                        // Fills the cheque amount only when the sheet cell is empty, so a cheque
                        // amount the user typed survives a recalculation.
                        if (SpreadsheetIOAPI.GetValue<THeader>((int)child.SourceId, x => (object)x.ChequeAmount) == null) // Check to see if the cheque amount is already set. If so, don't overwrite it.
                        {
                            SpreadsheetIOAPI.PutValue<THeader>((int)child.SourceId, x => (object)x.ChequeAmount, child.ChequeAmount == null ? null : (double?)child.ChequeAmount);
                        }
                    }
                }
                // Currency and both exchange rates are written unconditionally for every header,
                // unlike the amounts above.
                SpreadsheetIOAPI.PutValue<THeader>((int)child.SourceId, x => x.ChequeCurrency, child.ChequeCurrency);
                SpreadsheetIOAPI.PutValue<THeader>((int)child.SourceId, x => x.ExchangeRateBankToBaseCurrency, (double)child.ExchangeRateBankToBaseCurrency);
                SpreadsheetIOAPI.PutValue<THeader>((int)child.SourceId, x => x.ExchangeRate, (double)child.ExchangeRate);
            }
        }

        /// <summary>
        /// Returns without a message when ValidateRanges reports any problem. Otherwise it asks for
        /// confirmation before replacing sheet data with calculated values.
        /// </summary>
        public void CalculateValues()
        {
            if (ValidateRanges().Any())
                return;

            try
            {
                // Marks the start of bulk sheet processing. The matching false event in finally
                // resets it on every exit path, including the early returns and exceptions.
                EventPublisher?.Publish(new BulkSpreadsheetProcessingEvent(true));

                var dto = ExceleratorServicesBase.LoadSheet();

                // An empty sheet produces an alert and no API call.
                if (dto.Children.Count == 0)
                {
                    HandleAlert("There is no data on sheet to calculate!", CalculateValuesHelpPage);
                    return;
                }


                var result = DisplayYesNoConfirmation("Confirm Values Calculation.  Existing data will be replaced." + Environment.NewLine + "Do you want to continue?",
                                                       CalculateValuesHelpPage);
                if (result)
                {
                    var dtoUpdated = _cbReceiptsAPI.CalculatePrices(dto);
                    // Routes by error count. More than one error goes to the validation-error
                    // display, exactly one goes to the single-error handler, and only zero errors
                    // lets the values be written back.
                    if (dtoUpdated.ErrorList.Count > 1)
                    {
                        HandleValidationErrors(dtoUpdated.ErrorList);
                    }
                    else if (dtoUpdated.ErrorList.Count == 1)
                    {
                        HandleErrorAfterSave(dtoUpdated);
                    }
                    else
                    {
                        PopulateData(dtoUpdated);
                        HandleAlert("Values calculated!");
                    }
                }
            }
            catch (Exception ex)
            {
                HandleAppException(ex);
            }
            finally
            {
                EventPublisher?.Publish(new BulkSpreadsheetProcessingEvent(false));
            }
        }
        protected override string HelpFileName
        {
            get { return "Sage200CBReceipts.html"; }
        }

        protected override string ProgramName
        {
            get { return "Sage200 CBReceipts Excelerator"; }
        }

        /// <summary>
        /// Hides the progress display before the sheet is rewritten with the saved batch's values.
        /// </summary>
        protected override void UpdateSheetAfterSave(IMainBusinessObject batchDTO)
        {
            HideProgress();
            PopulateData(batchDTO);
        }

        protected override string GetReference(IMainBusinessObject dto)
        {
            // Uses the cheque number of the first receipt as the batch reference. This requires
            // CBReceiptList to contain at least one entry.
            return (((CBReceiptBaseDTO)dto).CBReceiptList[0]).ChequeNo;
        }

        protected override bool AllowToSaveFileAfterPost
        {
            get { return true; }
        }

        public void PopulateSpreadsheet(IList dtos)
        {
            // Like CalculateValues, this does nothing when range validation reports any problem.
            if (ValidateRanges().Any())
                return;

            // The range counter starts at 1 and is passed by ref, so PutDTOListToSheet can change
            // it.
            int rangeNo = 1;

            SpreadsheetIOAPI.PutDTOListToSheet(dtos, ref rangeNo);
        }

        /// <summary>
        /// Label passed into the results view. Being virtual, a derived class can supply a
        /// different transaction type.
        /// </summary>
        protected virtual string TransactionTypeDesc
        {
            get { return "Receipt"; }
        }

        public void PrintCBTransactionReport()
        {
            InternalPrintItems();
        }

        protected override ResultsEvent CreateResultsListViewModelHelper(IMainBusinessObject result, bool isSaved)
        {
            var bulkResults = result;
            // Supplies three extra values per header, in the same order as the three column titles
            // passed below.
            Func<CBCommonDTO, IList> addValues = dto =>
                new List<string> { dto.ChequeNo, dto.BankReference, dto.SecondReference };

            return CreateResultsListViewModelHelper(bulkResults, addValues,
                                                    new List<string> { "Cheque No", "Bank", "2nd Reference" },
                                                    TransactionTypeDesc, isSaved);
        }
    }
}
