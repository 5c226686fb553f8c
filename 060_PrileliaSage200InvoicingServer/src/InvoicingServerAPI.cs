/*
 * Invoicing server API built on the SOP base: it saves and posts invoices and credit notes,
 * applies hold-status changes, reports print status, lists print layouts, browses invoices and
 * prints them. Reads go through SOPDAO, the injected IInvoicingSDAO, usually after
 * RegisterInstancesAndReset. Printing goes to the injected printing service when there is one.
 * Otherwise each invoice is looked up, locked through a print coordinator, rendered by a report
 * from PopulateLayoutAndReport and marked printed. A DocumentType of "Invoice" selects invoice
 * handling; any other value is treated as a credit note.
 */
using Prilelia.API.Common.Licence;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Quotation;
using Prilelia.Sage200.Finance.Server.Validation.SOP.Order;
using Prilelia.Sage200.Finance.Server.Validation.SOP.Groups;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types.Invoicing;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Types.Interfaces;
using Sage.Accounting.Common;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.Reporting;
using Sage.Accounting.SOP;
using Sage.ObjectStore;
using System;
using System.Collections.Generic;

namespace Prilelia.Sage200.Invoicing.Server
{
    public class InvoicingServerAPI : SOPServerAPIBase<IInvoicingSDAO>, IInvoicingAPI
    {
        /// <summary>
        /// Null when no printing service is registered, because the bindings use ResolveOptional;
        /// PrintDocument then prints in-process.
        /// </summary>
        private readonly IPrintingService _printingService;

        protected override string OrderTypeDesc { get { return "Invoice"; } }

        public InvoicingServerAPI(IAPIServiceAggregate apiServiceAggregate,
            Finance.Server.Validation.SOP.Order.SOPDeleteLineValidator sopDeleteLineValidator,
            IInvoicingSDAO invoicingSDAO,
            IOpportunityHelper opportunityHelper,
            SalesOrderValidatorGroupBase salesOrderValidatorGroup,
            TraceableWarningValidator traceableWarningValidator,
            IStockSDAO stockSDAO,
            ITaxCodesAndTypesSDAO taxCodesAndTypesSDAO,
            IPrintingService printingService)
            : base(apiServiceAggregate, sopDeleteLineValidator, invoicingSDAO, opportunityHelper, salesOrderValidatorGroup, traceableWarningValidator, stockSDAO, taxCodesAndTypesSDAO)
        {
            _printingService = printingService;
        }

        protected override ModuleTypeEnum CurrentModule { get { return ModuleTypeEnum.Invoicing; } }

        /// <summary>
        /// Both licence types carry identical product codes, so either choice yields the same
        /// codes.
        /// </summary>
        protected override Prilelia.API.Common.Licence.LicenceService LicenceServiceFactory()
        {
            return InternalLicenceServiceFactory<InvoicingExLicence, InvoicingLicence>();
        }

        /// <summary>
        /// Document-number lookups reuse the invoice browse query by passing the arguments straight
        /// to GetInvoices.
        /// </summary>
        public override List<OrderDTO> GetMainEntityByDocumentNumbers(OrderDataServiceArgs orderDataServiceArgs)
        {
            return GetInvoices(orderDataServiceArgs);
        }

        protected override void InternalSaveSalesItem(SOPOrderReturn sopOrder, SalesOrderDTOBase salesOrderDto)
        {
            // Every DTO reaching this save path must be an InvoiceDTO, or the cast throws.
            var dto = (InvoiceDTO)salesOrderDto;

            // A credit-limit breach at any step is not rethrown: the DTO is marked IsOrderOnHold
            // and the remaining steps are skipped.
            try
            {
                // Any DocumentType other than exactly "Invoice" (case-sensitive) is cast to and
                // saved as a credit note.
                if (dto.DocumentType == "Invoice")
                {
                    SaveLines((SOPInvoiceOrder)sopOrder);

                    // Invoices already on hold are posted through a SOPInvoiceOrderCoordinator and
                    // then updated with event raising suppressed; other invoices use the order's
                    // own Post.
                    if (((SOPInvoiceOrder)sopOrder).DocumentStatus == DocumentStatusEnum.EnumDocumentStatusOnHold)
                    {
                        var invoiceCoordinator = new SOPInvoiceOrderCoordinator
                        {
                            Invoice = (SOPInvoiceOrder)sopOrder,
                        };

                        invoiceCoordinator.Post();
                        ((SOPInvoiceOrder)sopOrder).Update(UpdateFlags.IgnoreEventRaiser);
                    }
                    else
                    {
                        sopOrder.Post(true, true);
                    }
                }
                else
                {
                    SaveLines((SOPCreditNoteReturn)sopOrder);

                    sopOrder.Post(true);
                }

                // Hold changes apply only after posting, and only when the DTO flags a status
                // change. "Y" moves Live to OnHold and "N" moves OnHold to Live,
                // case-insensitively; any other pairing keeps the status but still calls Update.
                if (((OrderDTO)salesOrderDto).IsStatusChanged)
                {
                    if (((OrderDTO)salesOrderDto).OnHold.ToUpper() == "Y" && sopOrder.DocumentStatus ==  DocumentStatusEnum.EnumDocumentStatusLive)
                    {
                        sopOrder.DocumentStatus = DocumentStatusEnum.EnumDocumentStatusOnHold;
                    }
                    else if (((OrderDTO)salesOrderDto).OnHold.ToUpper() == "N" && sopOrder.DocumentStatus == DocumentStatusEnum.EnumDocumentStatusOnHold)
                    {
                        sopOrder.DocumentStatus = DocumentStatusEnum.EnumDocumentStatusLive;
                    }

                    sopOrder.Update();
                }
            }
            catch (Sage.Accounting.Exceptions.CustomerHasExceededCreditLimitException)
            {
                ((OrderDTO)salesOrderDto).IsOrderOnHold = true;
            }
            catch (Exception exception)
            {
                throw exception;
            }           
        }

        /// <summary>
        /// Returns true for every item without inspecting it.
        /// </summary>
        protected override bool CallTraceabilityValidator(SalesOrderDTOBase item)
        {
            return true;
        }

        public string GetDocumentPrintStatus(InvoiceDTO document)
        {
            // Resets the registered instances before the DAO lookup, as GetInvoices and the layout
            // methods also do.
            RegisterInstancesAndReset();

            var result = SOPDAO.GetInvoice(document);

            // Strips the enum prefix, so EnumDocumentStatusOnHold becomes "OnHold"; a missing
            // invoice gives null.
            return result == null ? null : result.DocumentStatus.ToString().Replace("EnumDocumentStatus", string.Empty);
        }

        public bool PrintDocument(PrintDocumentsDTO documents)
        {
            // A registered printing service handles the whole batch; the in-process path below
            // runs only when none was injected.
            if (_printingService != null)
                return _printingService.PrintReport(CurrentModule, documents);

            RegisterInstancesAndReset();
            //This method will print invoice one by one.

            foreach(var doc in documents.Documents)
            {
                // From and To hold the same number, so the coordinator covers just this document,
                // and the filter limits it to invoices.
                var coordinator = new SOPInvoicingPrintCoordinator
                {
                    DocumentNoFrom = doc.DocumentNo,
                    DocumentNoTo = doc.DocumentNo,
                    InvoiceCreditTypeFilter = new List<SOPInvoiceCreditTypeEnum> { SOPInvoiceCreditTypeEnum.tSOPInvoice }
                };

                SOPInvoiceCredits sopList = new SOPInvoiceCredits();

                // Looks up the SOP-sourced transaction with this document number; an unknown
                // number is skipped.
                sopList.Query.Filters.Add(new Filter("DocumentNo", doc.DocumentNo));
                sopList.Query.Filters.Add(new Filter("Source", Sage.Accounting.LedgerNumberEnum.SOP));

                sopList.Find();

                var transaction = sopList.First;

                if (transaction == null)
                    continue;

                // Keyed on the transaction's SOPInvoiceCredit value; the lock carries number,
                // date, customer reference, name and gross value as field values.
                ConcurrencyLockKey lockKey = new ConcurrencyLockKey("SOPInvoiceCredit", transaction.SOPInvoiceCredit.ToString());
                var sopTest = coordinator.LockingCoordinator.CreateConcurrencyLock(lockKey);

                sopTest.AddFieldValue(transaction.DocumentNo);
                sopTest.AddFieldValue(transaction.DocumentDate.ToShortDateString());
                sopTest.AddFieldValue(transaction.CustomerReference);
                sopTest.AddFieldValue(transaction.CustomerName);
                sopTest.AddFieldValue(transaction.InvoicedGrossValue.ToString());

                coordinator.Populate();
                
                // PopulateLayoutAndReport reads this item's layout version id and InvoiceCreditID.
                SOPInvCredPreparedItem preparedItem = new SOPInvCredPreparedItem(transaction.PrimaryKey.GetDbKey(), SOPInvoiceCreditTypeEnum.tSOPInvoice);

                ReportData reportData = new ReportData();
                Criteria criteria = new Criteria();

                // Order matters: index 0 is UseAlternativeLayout and index 1 is the key criterion
                // that PopulateLayoutAndReport fills through criteria[1].
                criteria.Add().Name = "UseAlternativeLayout";
                reportData.IsReprint = false;

                criteria.Add().Name = "Key_SOPInvoiceCredits_SOPInvoiceCreditID";

                var sopReport = PopulateLayoutAndReport(criteria, preparedItem);

                sopReport.ReportData = reportData;
                sopReport.Run();
                // Runs after the report, so print status changes only once this document's report
                // has run.
                coordinator.UpdateLockedInvoicesPrintStatus();
            }

                return true;
        }

        /// <summary>
        /// Prints the invoices with these numbers through PrintDocument.
        /// </summary>
        public override bool PrintItems(List<string> documentNos, string useLayout)
        {
            // Each number becomes an InvoiceFetchDTO typed "Invoice", and useLayout fills the
            // first two constructor arguments; for ["A1","A2"], PrintDocument receives two
            // documents.
            return PrintDocument(new PrintDocumentsDTO(useLayout, useLayout, false, documentNos.ConvertAll(no => new Finance.Server.Types.InvoiceFetchDTO(no, "Invoice"))));
        }

        /// <summary>
        /// Takes the first layout version whose id equals the prepared item's; with no match the id
        /// list stays empty and null is returned.
        /// </summary>
        private Report PopulateLayoutAndReport(Criteria criteria, SOPInvCredPreparedItem preparedItem)
        {
            SYSDocumentLayoutVersions layouts = new SYSDocumentLayoutVersions();
            SYSDocumentLayoutVersion currentLayout = null;
            List<object> invCredIds = new List<object>();

            foreach (SYSDocumentLayoutVersion layout in layouts)
            {
                if (preparedItem.SYSDocumentLayoutVersionID == layout.SYSDocumentLayoutVersionID)
                {
                    invCredIds.Add(preparedItem.InvoiceCreditID);
                    currentLayout = layout;
                    break;
                }
            }

            // Holds at most one id, because the loop breaks on the first match.
            if (invCredIds.Count > 0)
            {
                Report sopReport = Sage.Accounting.Application.ReportingService.CreateReport();

                // Puts the id into the key criterion added second by PrintDocument; the report
                // opens in Preview mode, with FileName set to "#" followed by the layout value.
                criteria[1].Values = invCredIds.ToArray();
                sopReport.OutputMode = OutputModeEnum.Preview;
                sopReport.FileName = "#" + currentLayout.Layout;
                sopReport.Criteria = criteria;

                return sopReport;
            }

            return null;
        }

        public List<string> GetInvoicePrintLayouts()
        {
            RegisterInstancesAndReset();
            // The invoice and credit-note layout lists differ only in the document type passed
            // here.
            return GetPrintLayouts(Finance.Types.DocumentTypeEnum.SalesInvoice);
        }

        public List<string> GetCreditNotePrintLayouts()
        {
            RegisterInstancesAndReset();
            return GetPrintLayouts(Finance.Types.DocumentTypeEnum.SalesCreditNotes);
        }

        public List<OrderDTO> GetInvoices(BrowseGetDataArgs dataArgs)
        {
            RegisterInstancesAndReset();
            return SOPDAO.GetInvoices(dataArgs);
        }

        public override void ConfirmForCalculatePrices(SOPOrderReturn salesOrder)
        {
            // Credit notes are confirmed directly with Confirm(true); every other order type uses
            // the base confirmation.
            var creditNote = salesOrder as SOPCreditNoteReturn;
            if (creditNote != null)
            {
                creditNote.Confirm(true);
            }
            else
            {
                base.ConfirmForCalculatePrices(salesOrder);
            }
        }

        protected override string GetProgressMessage(SalesOrderDTOBase dto, int currentRecord, int totalOrders)
        {
            // With Account "ACC1" as record 2 of 5, an invoice yields "Saving invoice for an
            // account ACC1 (2/5)"; any other type gets the credit-note wording.
            if (((InvoiceDTO)dto).DocumentType == "Invoice")
            {
                return $"Saving invoice for an account {dto.Account} ({currentRecord}/{totalOrders})";
            }
            else
            {
                return $"Saving credit note for an account {dto.Account} ({currentRecord}/{totalOrders})";
            }
        }

        public List<object> GetInvoicesByFields(BrowseGetDataArgs dataArgs)
        {
            return SOPDAO.GetInvoicesByFields(dataArgs);
        }
    }
}
