/*
 * Sales invoice version of the ledger Excelerator. The generic base drives sheet entry, saving and
 * enquiry, while this class supplies help pages, the program name, a reference for saved files and
 * the results grid columns. It also exposes download, populate and print entry points for the
 * client plugin API. Downloads are allowed only when the business API grants enquiry.
 */
using Prilelia.DTO.Base.Core;
using Prilelia.Excelerator.Types.Plugin;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.UI.Trader;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Sage200.Finance.Server.Types.SalesInvoice;
using Prilelia.Sage200.Finance.Types;
using System.Collections;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.SalesInvoice
{
    public class Excelerator : LedgerExcelerator<SalesInvoiceDTO, SalesInvoiceDetailDTO, SalesInvoiceBaseDTO>,
        IExClientPluginApi
    {
        private readonly ISalesInvoiceAPI _slInvoiceAPI;

        public Excelerator(IS200ExceleratorBaseServiceAggregate serviceAggregate,
            TransactionEnquiryBrowse transactionEnquiryBrowse) : base(serviceAggregate, transactionEnquiryBrowse)
        {
            // The as-cast leaves the field null when the business API is not a sales invoice API.
            _slInvoiceAPI = serviceAggregate.BusinessAPI as ISalesInvoiceAPI;
        }

        protected override string HelpFileName => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/sales-invoices-introduction";

        protected override string SaveHelpPage =>
            "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/sales-invoices-entering-invoices";

        protected override string TransactionEnquiryHelpPage =>
            "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/sales-invoices-transaction-enquiry";

        protected override string CalculateValuesHelpPage =>
            "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/sales-invoices-calculate-values";

        protected override string OptionsHelpPage =>
            "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/sales-invoices-options";

        protected override string ClearAllHelpPage =>
            "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/sales-invoices-clear-all";

        protected override string ProgramName => "Sage200 Sales Invoice Excelerator";

        protected override string GetReference(IMainBusinessObject dto)
        {
            var invoiceDTO = (SalesInvoiceBaseDTO)dto;
            // A batch holding one invoice with reference "INV1" yields "INV1"; a batch with zero
            // or several invoices yields the fixed "MultipleSLInvoices" label.
            return invoiceDTO.SalesInvoiceList.Count == 1 ? invoiceDTO.SalesInvoiceList[0].Reference : "MultipleSLInvoices";
        }

        protected override bool AllowToSaveFileAfterPost => true;

        public void DownloadSalesInvoice()
        {
            // When enquiry is disabled nothing is downloaded, and a business error event is
            // published instead.
            if (_slInvoiceAPI.CanEnquire())
            {
                DownloadInvoice();
            }
            else
            {
                var ev = new BusinessErrorEvent( "You cannot download SL Invoice(s) because this feature is disabled in Sage. Please contact Sage Administrator. ", "");
                EventPublisher.Publish(ev);
            }
        }

        public void PopulateSpreadsheet(IList dtos)
        {
            // The start row is passed by ref so the writer may advance it. The list is written
            // from row 1, and the updated row value is not used afterwards.
            int dummyStartRow = 1;
            SpreadsheetIOAPI.PutDTOListToSheet(dtos, ref dummyStartRow);
        }
        public void PrintReport()
        {
            InternalPrintItems();
        }

        /// <summary>
        /// One row a saved or validated invoice: its URN (given when it posts), account, reference
        /// and document type.
        /// </summary>
        protected override ResultsEvent CreateResultsListViewModelHelper(IMainBusinessObject result, bool isSaved)
        {
            // A null URN shows as "<Generate>", marking an invoice that has not yet been given
            // one. The column headers match the four values in the same order.
            return CreateResultsListViewModelHelper<SalesInvoiceDTO>(result,
                dto => new List<string> { dto.URN == null ? "<Generate>" : dto.URN.ToString(), dto.AccountReference, dto.Reference, dto.DocumentType },
                new List<string> { "URN", "Account", "Reference", "Type" }, "SL Invoice", isSaved);
        }
    }
}
