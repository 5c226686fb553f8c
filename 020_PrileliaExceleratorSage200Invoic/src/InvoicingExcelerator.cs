/*
 * Drives the invoicing workbook: it reads invoice and credit note numbers from the sheet, prints
 * or downloads them through the invoicing API, and writes saved numbers back to the sheet.
 * Document numbers and types are read by selected cells, by single row or by the whole sheet, and
 * these paths meet in GetDocumentTypes or in InvoiceFetchDTO pairs of number and type. A blank
 * type always becomes "Invoice". Printing runs in steps: validate the ranges, collect numbers,
 * show a print browse, and when the user picks rows, confirm and then call the API.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using Microsoft.VisualBasic.CompilerServices;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.Invoicing;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder;
using Prilelia.Sage200.Types.Interfaces;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Excelerator.Sage200.UI.Invoicing;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.Invoicing
{
    public class InvoicingExcelerator :
        SOPExceleratorBase<InvoiceDTO, InvoiceItemDTO, InvoiceBaseDTO>
    {
        private readonly InvoicingPrintBrowse.Factory _invoicePrintBrowseFactory;
        private readonly IInvoicingAPI _iInvoicingAPI;

        public InvoicingExcelerator(
            IOrderExceleratorServiceAggregate serviceAggregate,
            InvoicingPrintBrowse.Factory invoicePrintBrowseFactory)
            : base(serviceAggregate)
        {
            // The aggregate's BusinessAPI must implement IInvoicingAPI, or this cast throws
            // InvalidCastException while the object is being built.
            _iInvoicingAPI = (IInvoicingAPI)serviceAggregate.BusinessAPI;
            _invoicePrintBrowseFactory = invoicePrintBrowseFactory ?? throw new ArgumentNullException(nameof(invoicePrintBrowseFactory));
        }

        /// <summary>
        /// Keeps the base decision but adds one more rule: a document with fewer than two lines
        /// can't lose any. For example, with Children.Count 1 it shows an alert linked to the
        /// delete help page and returns false, even if the base allowed the delete.
        /// </summary>
        protected override bool CanDeleteOrderItems(OrderDTO orderDTO)
        {
            var result = base.CanDeleteOrderItems(orderDTO);

            if (orderDTO.Children.Count < 2)
            {
                HandleAlert($"Document:{ItemIdentifierDesc(orderDTO)} cannot have lines deleted as there is only one line.", DeleteHelpPage);
                result = false;
            }

            return result;
        }

        /// <summary>
        /// Reads DocumentNo values from the active cells, paired with their row offsets, and adds
        /// types through GetDocumentTypes. It returns null when the sheet read gives null, and
        /// PrintDocument then falls back to the whole sheet.
        /// </summary>
        List<InvoiceFetchDTO> GetItemsSelectedOnSheet()
        {
            var sheetList = SpreadsheetIOAPI.GetRangeValuesForActiveCells((InvoiceDTO x) => x.DocumentNo, 1);

            if (sheetList != null)
                return GetDocumentTypes(sheetList);
            else
                return null;
        }

        /// <summary>
        /// Mutable holder that matches a document number to its row offset while its type is being
        /// filled in; only DocType changes after construction.
        /// </summary>
        class DocNoTypeAndOff
        {
            public DocNoTypeAndOff(string docNo, int offset, string docType)
            {
                DocNo = docNo;
                Offset = offset;
                DocType = docType;
            }
            public readonly string DocNo;
            public readonly int Offset;
            public string DocType;

        }
        /// <summary>
        /// Starts every entry with an empty type. Types are read per row only when the sheet maps
        /// the DocumentType column, and any type still blank is then set to "Invoice". For example,
        /// offsets 3 and 4 with no type column both give type "Invoice".
        /// </summary>
        List<InvoiceFetchDTO> GetDocumentTypes(List<(int Offset, string Value)> sheetList)
        {
            var docNoTypes = new List<DocNoTypeAndOff>
            (
            from x in sheetList
            select new DocNoTypeAndOff(x.Value, x.Offset, "")
            );
            if (RangeGroupStatusCache.GetData().PropertyExists<InvoiceDTO>(x => x.DocumentType))
            {
                foreach (var item in sheetList)
                {
                    var docType = SpreadsheetIOAPI.GetValue<string, InvoiceDTO>(item.Offset, x => x.DocumentType);
                    if (!string.IsNullOrWhiteSpace(docType))
                        docNoTypes.First(x => x.Offset == item.Offset).DocType = docType;
                }
            }
            foreach (var item in docNoTypes)
            {
                if (string.IsNullOrWhiteSpace(item.DocType))
                    item.DocType = "Invoice";
            }
            return (from x in docNoTypes
                    select new InvoiceFetchDTO(x.DocNo, x.DocType)).ToList();
        }

        /// <summary>
        /// Fallback used when no cells are selected: scans every invoice on the loaded sheet and
        /// skips rows without a document number. If none remain, it publishes a business error and
        /// returns null, so callers must check for null.
        /// </summary>
        List<InvoiceFetchDTO> GetAllValuesOnSheet()
        {
            var invoicesSheet = (InvoiceBaseDTO)ExceleratorServicesBase.LoadSheet();

            var result = new List<InvoiceFetchDTO>();
            foreach (var invoice in invoicesSheet.InvoicesList)
            {
                if (!String.IsNullOrWhiteSpace(invoice.DocumentNo))
                {
                    result.Add(new InvoiceFetchDTO(invoice.DocumentNo, String.IsNullOrWhiteSpace(invoice.DocumentType) ? "Invoice" : invoice.DocumentType));
                }
            }
            if (result == null || result.Count == 0)
            {
                EventPublisher.Publish(new BusinessErrorEvent("Document number(s) not present on the worksheet"));
                return null;
            }
            return result;
        }

        /// <summary>
        /// Stops at once if range validation reports any problem. Otherwise it builds the list and
        /// opens the print browse; the actual printing runs later, in the callback, for the rows
        /// the user chooses.
        /// </summary>
        public void PrintDocument()
        {
            if (ValidateRanges().Any())
            {
                return;
            }
            var gotDocNosFromSheet = false;
            var invoicesToPrint = GetItemsSelectedOnSheet();
            if (invoicesToPrint == null || invoicesToPrint.Count == 0)
            {
                invoicesToPrint = GetAllValuesOnSheet();
            }
            if (invoicesToPrint == null)
                return;

            // Reaching here means a non-null list was read from the sheet, either from the
            // selected cells or from all rows.
            gotDocNosFromSheet = true;

            var vm = _invoicePrintBrowseFactory(invoicesToPrint, gotDocNosFromSheet);
            // Runs when the user confirms a selection: each selected row is cast to InvoiceDTO and
            // turned back into a number and type pair, and printed with the invoice and credit
            // note layouts chosen in the browse.
            vm.OnSelectedMethodToInvoke = (vmb, i) =>
            {
                var myVM = vmb as InvoicingPrintVM;
                var infos = myVM.SelectedData.Select(x =>
                {
                    var invoice = x as InvoiceDTO;
                    return new InvoiceFetchDTO(invoice.DocumentNo, invoice.DocumentType);
                }).ToList();
                PrintInvoices(infos, myVM.SelectedInvoiceLayout, myVM.SelectedCreditNoteLayout);
            };
            vm.DisplayBrowse();
        }

        /// <summary>
        /// An empty list returns without a prompt. The confirmation result is read right after
        /// Publish, so the handler must set Result while it is being published. A false return from
        /// the API and a thrown exception are reported through separate events.
        /// </summary>
        private void PrintInvoices(List<InvoiceFetchDTO> invoices, string invoiceLayout, string creditNoteLayout)
        {
            if (invoices.Count == 0)
            {
                return;
            }
            var confirmEvent = new DisplayConfirmationEvent("Are you sure to print selected invoice(s)?");
            EventPublisher.Publish(confirmEvent);
            if (!confirmEvent.Result)
            {
                return;
            }

            var PrintDTO = new PrintDocumentsDTO(invoiceLayout, creditNoteLayout, false, invoices);
            try
            {
                var ret = ((IInvoicingAPI)BusinessAPI).PrintDocument(PrintDTO);
                if (!ret)
                {
                    EventPublisher.Publish(new BusinessErrorEvent("Error in printing"));
                }
                else
                {
                    EventPublisher.Publish(new AlertEvent("Printing successful"));
                }
            }
            catch (Exception ex)
            {
                EventPublisher.Publish(new AppExceptionEvent(ex, "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/invoicing-print"));
            }
        }

        protected override string HelpFileName => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/invoicing";

        protected override string OptionsHelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/invoicing-options";

        protected override string CalculateValuesHelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/invoicing-calculate-values";

        protected override string DeleteHelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/invoicing-delete-items";

        protected override string SaveHelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/invoicing-entering-invoices-and-credit-notes";

        protected override string ClearAllHelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/invoicing-clear-all";

        protected override string ProgramName => "Sage200 Invoicing Excelerator";
        /// <summary>
        /// Download is gated by CanEnquire on the invoicing API; when that is false the user gets a
        /// business error and no browse opens.
        /// </summary>
        public void DownloadInvoice()
        {
            if (_iInvoicingAPI.CanEnquire())
            {
                InternalDownload(OrderEntityBrowse);
            }
            else
            {
                BusinessErrorEvent errEvent = new BusinessErrorEvent("You cannot download invoice(s) because this feature is disabled in Sage. Please contact Sage Administrator. ", "");
                EventPublisher.Publish(errEvent);
            }
        }

        protected override string SaveProgressMessageDescription => "Saving Invoice...";

        protected override bool AllowToSaveFileAfterPost => true;

        protected override string TransactionTypeDesc => "Invoice/Credit note";

        /// <summary>
        /// Hides the progress display first, then writes each saved invoice's DocumentNo and
        /// DocumentType back to the row given by its SourceId. SourceId must convert to an integer,
        /// or Conversions.ToInteger throws.
        /// </summary>
        protected override void UpdateSheetAfterSave(Prilelia.DTO.Base.Core.IMainBusinessObject batchDTO)
        {
            HideProgress();
            foreach (InvoiceDTO item in ((InvoiceBaseDTO)batchDTO).InvoicesList)
            {
                SpreadsheetIOAPI.PutValue(Conversions.ToInteger(item.SourceId), ExUtils.GetFullPropertyName((InvoiceDTO x) => x.DocumentNo), item.DocumentNo);
                SpreadsheetIOAPI.PutValue(Conversions.ToInteger(item.SourceId), ExUtils.GetFullPropertyName((InvoiceDTO x) => x.DocumentType), item.DocumentType);

            }
        }

        /// <summary>
        /// Identifies a document by both number and type, since a number alone is not enough to
        /// fetch it. Passing anything other than an InvoiceDTO throws.
        /// </summary>
        protected override object ItemIdentifier(OrderDTO orderDTO)
        {
            var doc = orderDTO as InvoiceDTO;
            if (doc is null)
            {
                throw new Exception("Invoice OrderIdentifier attemped use not with InvoiceDTO");
            }
            return new InvoiceFetchDTO(doc.DocumentNo, doc.DocumentType);
        }

        /// <summary>
        /// Formats as type, hyphen, number; for example type "Invoice" and number "1001" give
        /// "Invoice-1001". A non-InvoiceDTO throws InvalidCastException here.
        /// </summary>
        protected override string ItemIdentifierDesc(OrderDTO orderDTO)
        {
            return $"{((InvoiceDTO)orderDTO).DocumentType}-{ orderDTO.DocumentNo}";
        }

        /// <summary>
        /// Wraps the single row's number and offset in a one-item list, so the same type lookup and
        /// "Invoice" default as the multi-row path apply; First takes that single result.
        /// </summary>
        protected override object InternalGetDocumentID()
        {
            var info = base.InternalGetDocumentNo();
            return
                GetDocumentTypes(
                    new List<(int Offset, string Value)>() { (info.docNoRow, info.docNo) }).First();
        }

    }
}
