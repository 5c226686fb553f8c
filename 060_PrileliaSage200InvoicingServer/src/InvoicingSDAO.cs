/*
 * Reads Sage sales invoices and credit notes for the API in two ways. GetInvoicesByFields runs an
 * InvoiceViews query with only the requested columns. It filters either by a list of document
 * numbers or by status, customer and invoice-or-credit type, and turns each row into a plain
 * object list. GetInvoices loads each requested document in full through a lookup and a view
 * coordinator, then maps the header and, unless header-only is asked for, its lines into DTOs.
 * Both loops stop on cancellation, flag it on the args and return what was gathered so far.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.API.Common;
using Prilelia.API.Types;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.Financials;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.SOP;
using Sage.Accounting.Stock;
using Sage.Common.Data;
using Sage.Common.Instrumentation;
using Sage.MMS.View.Data.Invoicing;
using Sage.ObjectStore;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Types;
using Sage.Accounting.Exceptions.Commercials;
using FilterOperator = Sage.Common.Data.FilterOperator;
using InOperator = Sage.Common.Expressions.InOperator;
using LogicalOperator = Sage.Common.Data.LogicalOperator;

namespace Prilelia.Sage200.Invoicing.Server
{
    public class InvoicingSDAO : SOPDAOBase, IInvoicingSDAO
    {
        public InvoicingSDAO(IDAOServiceAggregate daoServiceAggregate, IStockSDAO stockSDAO, INominalAccountSDAO nominalAccountSDAO, IItemByExternalId<SOPOrder> salesOrderByExternalId) : base(daoServiceAggregate, stockSDAO, nominalAccountSDAO, salesOrderByExternalId)
        {
        }

        /// <summary>
        /// Adds one OR group to the query, so a row matches when its invoice/credit type is either
        /// invoice or credit note; the group joins the caller's other filters as one more
        /// condition.
        /// </summary>
        private void AddFilters(Filters filters)
        {
            var invoiceFilter = new Filter("SOPInvoiceCreditTypeID", SOPInvoiceCreditTypeEnum.EnumSOPInvoiceCreditTypeInvoice);
            var creditNoteFilter = new Filter("SOPInvoiceCreditTypeID", SOPInvoiceCreditTypeEnum.EnumSOPInvoiceCreditTypeCreditNote);
            var invoiceOrCreditNoteFilters = new Filters();
            invoiceOrCreditNoteFilters.Add(invoiceFilter);
            invoiceOrCreditNoteFilters.Add(creditNoteFilter);
            invoiceOrCreditNoteFilters.LogicalOperator = LogicalOperator.Or;
            filters.Add(invoiceOrCreditNoteFilters);
        }

        /// <summary>
        /// Loads one document by number and type and, when none is found, throws an exception
        /// naming the number before any mapping is done.
        /// </summary>
        private InvoiceDTO GetInvoiceDetails(string documentNo, string documentType, BrowseGetDataArgs dataArgs)
        {
            var sopInvoiceCredit = GetInvoice(documentNo, documentType);
            // Browse args of another type are read as none, so the lines are added.
            var args = dataArgs as OrderDataServiceArgs;
            if (sopInvoiceCredit == null)
            {
                throw new Exception("Invalid document number " + documentNo);
            }
            // The coordinator turns the stored invoice or credit into the SOPOrderReturn view that
            // the shared order and line mappers read.
            var viewInvoiceCreditCoordinator = new ViewInvoiceCreditCoordinator();
            viewInvoiceCreditCoordinator.Populate(sopInvoiceCredit);
            var sopOrderReturn = viewInvoiceCreditCoordinator.SOPOrderReturn;
            var invoiceDto = (InvoiceDTO)PopulateOrder(sopOrderReturn, new InvoiceDTO());
            // Status is the enum member name without its prefix, e.g. EnumDocumentStatusLive
            // becomes Live.
            invoiceDto.Status = Enum.GetName(typeof(DocumentStatusEnum), sopInvoiceCredit.DocumentStatus).Replace("EnumDocumentStatus", string.Empty);

            foreach (SOPOrderReturnLine item in sopOrderReturn.Lines)
            {
                // With header-only args the loop still walks every line but adds none, so Children
                // stays empty.
                if (args == null || !args.HeaderOnly)
                {
                    invoiceDto.Children.Add(
                        PopulateOrderLine(invoiceDto, item, new InvoiceItemDTO()));
                }
            }
            return invoiceDto;
        }

        /// <summary>
        /// Expects GetTheseCodes to hold a List&lt;object&gt; of InvoiceFetchDTO; any other item
        /// type makes the cast fail inside the loop.
        /// </summary>
        public List<OrderDTO> GetInvoices(BrowseGetDataArgs dataArgs)
        {
            Ensure.IsNotNull(nameof(dataArgs) + " of " + nameof(GetInvoices), dataArgs);

            var result = new List<OrderDTO>();
            foreach (var current in ((List<object>)dataArgs.GetTheseCodes).Cast<InvoiceFetchDTO>())
            {
                // On cancellation the invoices already loaded are returned, and WasCancelled tells
                // the caller the list is partial.
                if (dataArgs.Token.IsCancellationRequested)
                {
                    dataArgs.WasCancelled = true;
                    break;
                }

                // A blank type or any casing of invoice, e.g. "INVOICE" or "invoice", gives
                // Invoice; any other text, e.g. "Credit", gives CreditNote.
                result.Add(
                    GetInvoiceDetails(current.DocumentNo,
                    string.IsNullOrWhiteSpace(current.DocumentType) ||
                    current.DocumentType.ToUpper() == "INVOICE"
                        ? "Invoice"
                        : "CreditNote",
                        dataArgs));
            }
            return result;
        }

        /// <summary>
        /// After the shared header mapping, the DTO document type is set from the Sage type: a
        /// credit note gives CreditNote and every other type gives Invoice.
        /// </summary>
        protected override void InternalPopulateOrder(SOPOrderReturn sopOrder, SalesOrderDTOBase orderDTO)
        {
            base.InternalPopulateOrder(sopOrder, orderDTO);
            ((InvoiceDTO)orderDTO).DocumentType = sopOrder.DocumentType == SOPDocumentTypeEnum.EnumSOPDocumentTypeCreditNote ? "CreditNote" : "Invoice";
        }

        public List<Object> GetInvoicesByFields(BrowseGetDataArgs dataArgs)
        {
            var invoices = new InvoiceViews();

            var fieldList = dataArgs.GetTheseFields.ToList();

            // The ID column is always queried, even when it is not requested, because GetKey reads
            // SOPInvoiceCreditID from each row.
            if (!fieldList.Contains("SOPInvoiceCreditID"))
                fieldList.Add("SOPInvoiceCreditID");

            foreach (var column in fieldList)
            {
                invoices.Query.Columns.Add(new Column(column));
            }

            // Only order browse args filter the query; with any other args type every invoice view
            // row is returned.
            if (dataArgs is OrderDataServiceArgs args)
            {
                // When codes are given, they alone select rows by DocumentNo, and the status,
                // account and type filters are not applied.
                if (dataArgs.GetTheseCodes != null)
                {
                    InFilter inFilter = InFilter.CreateNew("DocumentNo", InOperator.In, ((List<object>)dataArgs.GetTheseCodes).ToArray());
                    invoices.Query.Filters.Add(inFilter);
                }
                else
                {
                    // The collection is changed in place, so the returned value is not needed
                    // here; AccountName is matched against the customer account reference.
                    FilterRecords(invoices, args.OrderStatus, args.AccountName, "DocumentStatusID");
                    AddFilters(invoices.Query.Filters);
                }
            }

            var invoiceResultSet = new List<object>();
            foreach (InvoiceView invoice in invoices)
            {
                if (dataArgs.Token.IsCancellationRequested)
                {
                    dataArgs.WasCancelled = true;
                    break;
                }

                // Each row becomes a list of values built for fieldList, which may include the
                // added ID column.
                invoiceResultSet.Add((List<object>)this.DefaultCreateResultSet(invoice, fieldList));
            }
            return invoiceResultSet;
        }

        protected override object GetKey(object persistentObject)
        {
            return ((InvoiceView)persistentObject).SOPInvoiceCreditID;
        }

        /// <summary>
        /// Clears the collection's default filters so only the filters added here apply, then sorts
        /// by ID and then by document number.
        /// </summary>
        private PersistentObjectCollection FilterRecords(PersistentObjectCollection items, OrderStatusFetchEnum orderStatusFetchEnum, string customerReference, string sageStatus, SOPOrderItems sopOrders = null)
        {
            items.DefaultFilters.Clear();
            items.Query.Sorts.Add(new Sort("SOPInvoiceCreditID", false));
            items.Query.Sorts.Add(new Sort("DocumentNo", false));
            // NotCompleted excludes complete documents; Completed and Live each require that
            // status and also exclude on hold; any other fetch value adds no status filter.
            switch (orderStatusFetchEnum)
            {
                case OrderStatusFetchEnum.NotCompleted:
                    items.Query.Filters.Add(new Filter(sageStatus, FilterOperator.NotEqual, DocumentStatusEnum.EnumDocumentStatusComplete));
                    break;
                case OrderStatusFetchEnum.Completed:
                    items.Query.Filters.Add(new Filter(sageStatus, DocumentStatusEnum.EnumDocumentStatusComplete));
                    items.Query.Filters.Add(new Filter(sageStatus, FilterOperator.NotEqual, DocumentStatusEnum.EnumDocumentStatusOnHold));
                    break;
                case OrderStatusFetchEnum.Live:
                    items.Query.Filters.Add(new Filter(sageStatus, DocumentStatusEnum.EnumDocumentStatusLive));
                    items.Query.Filters.Add(new Filter(sageStatus, FilterOperator.NotEqual, DocumentStatusEnum.EnumDocumentStatusOnHold));
                    break;
            }
            // A null or blank reference adds no customer filter.
            if (!string.IsNullOrWhiteSpace(customerReference))
            {
                items.Query.Filters.Add(new Filter(new Filter("CustomerAccountReference", customerReference)));
            }
            return items;
        }

        /// <summary>
        /// Copies browse fields from the stored document; AccountDocumentNo is also filled with the
        /// document number, and the type loses its EnumInvoiceCreditType prefix.
        /// </summary>
        private void PopulateInvoiceDetailForBrowse(SOPInvoiceCredit item, InvoiceDTO invoice)
        {
            invoice.DocumentNo = item.DocumentNo;
            invoice.Account = item.Customer.Reference;
            invoice.AccountName = item.CustomerName;
            invoice.DocumentDate = item.DocumentDate;
            invoice.AccountDocumentNo = item.DocumentNo;
            invoice.OrderValue = item.InvoicedGrossValue;
            invoice.Status = item.DocumentStatus.ToString().Replace("EnumDocumentStatus", string.Empty);
            invoice.DocumentType = item.InvoiceCreditType.ToString().Replace("EnumInvoiceCreditType", string.Empty);
        }

        /// <summary>
        /// The document must be an InvoiceDTO, because its DocumentType is passed with the number
        /// to FindSalesInvoice to choose between invoice and credit note.
        /// </summary>
        public Sage.Accounting.SOP.SOPOrderReturn GetInvoice(SalesOrderDTOBase document)
        {
            return FindSalesInvoice(document.DocumentNo, ((InvoiceDTO)document).DocumentType);
        }
    }
}
