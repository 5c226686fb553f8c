using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types.MetaData;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.Excelerator.Sage200.Services.Ledger;
using Prilelia.Excelerator.Sage200.Types;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Sage200.UI.Trader;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Ranges;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Linq.Expressions;
using System.Runtime.Serialization;
using System.Text;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Sage200.Server.Types;
using Microsoft.VisualBasic.CompilerServices;

namespace Prilelia.Excelerator.Sage200.Finance
{
    /// <summary>
    /// Base for ledger invoice and credit note sheets. THeader is the saved transaction type,
    /// TDetail its line type and TBase the batch type that holds the headers as children.
    /// </summary>
    [DataContract]
    public abstract class LedgerExcelerator<THeader, TDetail, TBase> : S200TransactionsExceleratorBase
        where THeader : LedgerDTO
        where TDetail : LedgerDetailDTO, new()
        where TBase : LedgerBaseDTO, new()

    {

        /// <summary>
        /// Default dependency injection implementation of the CustomFieldsLoader.
        /// </summary>
        public ICustomFieldsLoader CustomFieldsLoader { get; set; }

        /// <summary>
        /// Set once in the constructor and reused by every download, so the browse settings from
        /// one download remain until the next one overwrites them.
        /// </summary>
        private readonly TransactionEnquiryBrowse _transactionEnquiryBrowse;


        /// <summary>
        /// business API reference for the ledger invoice..
        /// </summary>
        protected ILedgerInvoiceAPI<THeader> _proxy;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="serviceAggregate">Ledger Services Aggregate. The container to be injected.</param>
        /// <param name="transactionEnquiryBrowse"></param>
        public LedgerExcelerator(IS200ExceleratorBaseServiceAggregate serviceAggregate, TransactionEnquiryBrowse transactionEnquiryBrowse) : base(serviceAggregate)
        {
            _transactionEnquiryBrowse = transactionEnquiryBrowse ?? throw new ArgumentNullException(nameof(transactionEnquiryBrowse));
            // The business API on the aggregate must implement ILedgerInvoiceAPI for this THeader.
            // Otherwise the cast throws here, at construction, rather than at the first tax
            // calculation or download.
            _proxy = (ILedgerInvoiceAPI<THeader>)serviceAggregate.BusinessAPI;
        }

        /// <summary>
        /// Message displayed to be displayed when there is no valid licence in place
        /// </summary>       
        protected override string DemoMessage => "Demo licences are limited to a maximum of 5 lines. Please obtain a full licence to remove restrictions." + Environment.NewLine + "Thank you for using Excelerator Technology." + Environment.NewLine + "Prilelia Limited : +44 (0)20 7946 0000";

        /// <summary>
        /// Save DTO
        /// </summary>
        /// <returns></returns>
        public override IMainBusinessObject SaveBatch()
        {
            // The transaction size option sets how the batch is split when it is saved. Headers
            // already saved are excluded before the save is attempted.
            return InternalSaveBatch(
                dto => AttemptSaveWithSplit<TBase, THeader>(BaseExceleratorOptions.GetTransactionSizeOptionKeyOption(OptionsConfigurationService), dto),
                ExcludeSaved<THeader>);
        }


        #region Calculate Tax

        /// <summary>
        /// Default invoice type unless set.
        /// </summary>
        protected virtual string InvoiceTypeDesc => "Sales";

        /// <summary>
        /// Adds a WarningMessageDTO to each line to enforce the saving of warnings
        /// </summary>
        protected void IgnoreAllErrors(MainBusinessDTO businessDTO)
        {
            // With no batch or no children there is nothing to flag, so the method returns without
            // adding warnings.
            if (businessDTO == null || businessDTO.Children == null) return;
            // The cast assumes Children is a List of THeader. Any other collection type throws
            // InvalidCastException.
            foreach (var line in (List<THeader>)businessDTO.Children)
            {
                line.IgnoreAllWarnings = true;
                line.IgnoreWarnings.Add(new WarningMessageDTO() { AcceptsGlobalIgnore = true });
            }
        }
        /// <summary>
        /// Cast Service to derived so that we get to the core Excelerator function.
        /// </summary>
        /// <returns></returns>
        protected LedgerExceleratorService<THeader, TDetail, TBase> CastExceleratorService()
        {
            return (LedgerExceleratorService<THeader, TDetail, TBase>)ExceleratorServicesBase;
        }
        /// <summary>
        /// Calculates and Populates the masters in the ranges defined on the sheet.
        /// </summary>
        public void CalculateTax()
        {
            // In non-interactive mode the confirmation is skipped and the calculation always
            // proceeds.
            if (NonInteractiveMode == false && DisplayYesNoConfirmation("Confirm Values Calculation.  Existing data will be replaced." + Environment.NewLine + "Do you want to continue?", CalculateValuesHelpPage) == false)
                return;

            try
            {
                // Any range validation failure stops the calculation before the sheet is read.
                if (ValidateRanges().Any()) return;

                var dto = ExceleratorServicesBase.LoadSheet();

                //Enforce ignore errors. As needed for pulbished functionality on sage
                IgnoreAllErrors(dto);

                //Hide progressbar coming from collecting sheet
                HideProgress();

                //Ask user if they want to overwrite VAT in dto 
                if (HasTaxOrGoodsValue((LedgerBaseDTO)dto) && NonInteractiveMode == false && DisplayYesNoConfirmation("Overwrite VAT/Goods Value entered on the sheet?") == false)
                {
                    // Declining at this point still leaves the header and detail values cleared on
                    // the loaded dto. Nothing has been written to the sheet yet, though.
                    return;
                }

                ShowProgress("Calculating values");
                if (EventPublisher != null)
                    EventPublisher.Publish(new BulkSpreadsheetProcessingEvent(true));
                // The bulk-processing event is published before the call and undone in finally, so
                // the sheet is out of bulk mode on every exit path, including exceptions.
                var result = (MainBusinessDTO)_proxy.CalculateTax(dto);
                HideProgress();
                // Values are written back only when the whole batch has no errors or cancelled
                // warnings. One bad line means none are written.
                if (result.HasErrorsOrCancelledWarnings == false)
                {
                    //set the result back to the spreadsheet. at the moment we are rewriting the tax back.

                    CastExceleratorService().CopyDTOPartiallyToSheet(result.Children.Cast<THeader>().ToList());
                }
                else
                {
                    HandleValidationErrors(result.ErrorList);
                }
            }
            catch (Exception ex)
            {
                HideProgress();
                HandleAppException(ex);
            }
            finally
            {
                // This runs after the early return at the overwrite prompt too, so a false event
                // can be published without a matching true one.
                if ((this.EventPublisher != null))
                {
                    this.EventPublisher.Publish(new BulkSpreadsheetProcessingEvent(false));
                }
                HideProgress();
            }
        }
        #endregion

        #region Transaction Enquiry
        /// <summary>
        /// The help page to be shown on this specific browse
        /// </summary>
        protected virtual string TransactionEnquiryHelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/purchase-invoice-transaction-enquiry";

        /// <summary>
        /// Download Transaction Enquiry Queries into spreadsheet
        /// </summary>
        public void DownloadInvoice()
        {
            try
            {
                if (ValidateRanges().Any()) return;

                //Get size
                var size = 0;
                var status = RangeGroupStatusCache.GetData();
                // The row count comes from the Reference range. With no such range the size stays
                // 0, and the browse below is single-select.
                if (status.PropertyExists<THeader>(x => x.Reference))
                    size = SpreadsheetIOAPI.GetRowCount<THeader>(x => x.Reference);

                //Set defaults
                _transactionEnquiryBrowse.AllowTransactionsFromDifferentAccounts = true;
                string accRef = "";
                if (status.PropertyExists<THeader>(x => x.AccountReference))
                {
                    // An account reference range of exactly one cell fixes the trader for the
                    // browse and blocks transactions from other accounts. Larger ranges allow any
                    // account.
                    if (status.StatusList.Item<THeader>(x => x.AccountReference).RangeSize == 1)
                    {
                        // Row 1 is read and converted with ToString. An empty cell that comes back
                        // as null would throw.
                        accRef = SpreadsheetIOAPI.GetValue<THeader>(1, x => x.AccountReference).ToString();
                        _transactionEnquiryBrowse.AllowTransactionsFromDifferentAccounts = false;
                    }
                }

                _transactionEnquiryBrowse.DefaultTrader = accRef;

                //Pop up browse
                _transactionEnquiryBrowse.UseMultiSelection = (size > 1);
                _transactionEnquiryBrowse.HelpPage = TransactionEnquiryHelpPage;
                var result = _transactionEnquiryBrowse.BrowseData();

                // A null result means the browse was cancelled, and the sheet is left untouched.
                if (result != null)
                {
                    //Get selected List
                    var ids = new List<long>(from item in (List<object>)result.DataRows select ((LedgerDTO)item).URN.Value);

                    // Download starts only once every range has been cleared. If clearing is
                    // refused or fails, the sheet keeps its current contents.
                    if (ClearAllRanges())
                    {
                        // The browse view model supplies the nominal ledger limit and the credit
                        // note sign reversal for this download.
                        var viewModel = (TransactionEnquiryVM) _transactionEnquiryBrowse.ViewModel;
                        
                        CastExceleratorService().DownloadInvoices(ids, _proxy, 
                            viewModel.LimitNLTransactions, viewModel.ReverseSignForCreditNotes);
                    }
                }
            }
            catch (Exception ex)
            {
                HideProgress();
                // Resets the download-range write flag so a failed download does not leave later
                // writes going to the download range.
                SpreadsheetIOAPI.PutValueInDownloadRange = false;
                HandleAppException(ex);
            }
        }
        #endregion



        /// <summary>
        /// Checks to see if dto has any VAT or Goods value
        /// </summary>
        /// <param name="ledgerBaseDTO"></param>
        /// <returns></returns>
        private bool HasTaxOrGoodsValue(LedgerBaseDTO ledgerBaseDTO)
        {
            // Despite the name, this also clears the values it finds. Header goods, tax discount
            // and tax, plus detail tax, are set to null so the recalculation starts clean.
            bool hasGoods = false;

            foreach (THeader header in ledgerBaseDTO.Children)
            {
                // clear header goods, discount, tax values to enforce welflow
                if (header.GoodsValue != null) { header.GoodsValue = null; hasGoods = true; }
                // The tax discount amount is cleared but does not count toward the result, so a
                // sheet with only a discount gives no overwrite prompt.
                if (header.TaxDiscountAmount != null) { header.TaxDiscountAmount = null; }
                if (header.TaxValue != null) { header.TaxValue = null; hasGoods = true; }

                // check detail tax value
                foreach (TDetail detail in header.Children)
                {
                    if (detail.TaxValue != null) { detail.TaxValue = null; hasGoods = true; }
                }
            }

            return hasGoods;
        }
        /// <summary>
        /// Confirmation to display before a save
        /// Added to check for multibatch exclude
        /// </summary>
        /// <returns></returns>
        protected override bool DisplaySaveConfirmation()
        {
            // Tell that only updates are allowed if header data only found.
            StringBuilder sb = new StringBuilder();
            var transactionSplit = BaseExceleratorOptions.GetTransactionSizeOptionKeyOption(this.OptionsConfigurationService);
            bool abortOnError = BaseExceleratorOptions.GetContinueSaveOnErrorOption(this.OptionsConfigurationService);

            // When splitting or continue-on-error is active, a batch can save partly. Without an
            // UpdateStatus range, the sheet would not show which rows saved.
            if (transactionSplit > 0 || abortOnError)
            {
                StringBuilder warning = new StringBuilder();

                var status = RangeGroupStatusCache.GetData();
                if (!status.PropertyExists<THeader>(x => x.UpdateStatus))
                {
                    if (transactionSplit > 0)
                        warning.AppendLine($"Warning - You have a transaction size option set to {transactionSplit} but no UpdateStatus range included.");

                    if (abortOnError)
                        warning.AppendLine($"Warning - You have the \"Continue save on error?\" option set but no UpdateStatus range included.");

                    warning.AppendLine("Its is safer to record the result in the UpdateStatus range");
                }

                sb.Append(warning.ToString());
            }

            //Check if transations has Multin ledger meta data.

            var rngStatus = this.RangeGroupStatusCache.GetData();
            // Transaction level 2 metadata present among the sheet ranges counts as detail data.
            // Without it, only header ranges exist and the batch can only update existing records.
            var metaProperties = (from x in ExcelMetaDataCache.GetData()
                where x.TransactionLevel == 2 && rngStatus.PropertyExists(x.PropertyName)
                select x).Any();


            if (!metaProperties)
            {
                sb.AppendLine("Header data only found.  Only updates will be allowed. ");
            }


            return DisplaySaveConfirmation(sb.ToString(), SaveHelpPage);
        }



        /// <summary>
        /// updates the sheet to mark records as saved.
        /// </summary>
        /// <param name="batchDTO">the batch dto from the web service.</param>

        protected override void UpdateSheetAfterSave(IMainBusinessObject batchDTO)
        {
            // Each header's SourceID holds the sheet row it came from. It is converted to an
            // integer so the saved URN goes back to the same row.
            foreach (THeader dto in ((IEditableBusinessObject)batchDTO).Children)
            {
                //used as typecast the businessObject.sourceid is an odject because a one to many list can have a description as a source id in the objects structure.
                SpreadsheetIOAPI.PutValue<THeader>(Conversions.ToInteger(dto.SourceId), x => x.URN,
                    ((ExtendedMainBusinessDTO)dto).URN);
            }
            HideProgress();
        }

        /// <summary>
        /// Checks population then prints.
        /// </summary>
        /// <param name="reportName">The report name.</param>
        /// <param name="itemName">Name of the item.</param>
        /// <param name="primaryRange"></param>
        /// <param name="printItemSelection"></param>
        protected virtual void InternalPrint(string reportName, string itemName, Expression<Func<THeader, object>> primaryRange, Func<List<string>, bool, (bool cancelled, List<string> selectedItems)> printItemSelection)
        {
            if (ValidateRanges().Any()) return;
            // The report name, item name, primary range and selection callback are not used here.
            // Printing depends only on the ranges passing validation.
            ItemPrint.PrintItems();
        }
    }
}
