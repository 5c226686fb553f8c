/*
 * Reads posted sales ledger entries through the Sage object store for invoice enquiries and
 * duplicate checks, and plugs the sales-specific parts into the shared LedgerInvoiceSDAO base.
 * GetTransactions builds, without running it, a query for one customer's entries that are not
 * fully allocated. TransactionEnquiry loads one entry by URN, turns it into a SalesInvoiceDTO and
 * adds its project costing transactions. The two Is…Exists methods run a query on customer, date
 * and one of two reference fields. The DTO factory overrides and PopulateExtraLedgerValues are the
 * hooks through which the base class builds and fills sales-typed results.
 */
using System;
using Prilelia.Sage200.Finance.Server.LedgerInvoice;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.SalesInvoice;
using Prilelia.Sage200.Server;

namespace Prilelia.Sage200.SLInvoices.Server
{
    public class SalesInvoiceSDAO : LedgerInvoiceSDAO, ISalesInvoiceSDAO
    {
        /// <summary>
        /// Shared instance behind GetInstance, created on first read and kept for the life of the
        /// process.
        /// </summary>
        private static SalesInvoiceSDAO _instance;

        public SalesInvoiceSDAO() { }

        /// <summary>
        /// Throws for a null, empty or whitespace reference before any lookup, so a blank key never
        /// reaches GetCustomer. The returned collection holds filters and a sort but Find is not
        /// called here.
        /// </summary>
        protected override Sage.Accounting.TradeLedger.PostedTradingAccountEntries GetTransactions(string accountReference)
        {
            if (string.IsNullOrWhiteSpace(accountReference))
            {
                throw new Exception("Customer reference required.");
            }

            Sage.Accounting.SalesLedger.Customer customer = GetCustomer(accountReference);

            Sage.Accounting.SalesLedger.PostedSalesAccountEntries postedSalesAccountEntries = Sage.Accounting.SalesLedger.PostedSalesAccountEntriesFactory.Factory.CreateNew();

            // Restricts the query to the customer's database key rather than the account reference
            // text.
            postedSalesAccountEntries.Query.Filters.Add(new Sage.ObjectStore.Filter("SLCustomerAccountID", customer.PrimaryKey.GetDbKey()));
            // Value is not bound as a parameter, so it names the DocumentAllocatedValue column
            // rather than a text literal, and only entries whose gross value differs from their
            // allocated value remain, for example gross 120 with 50 allocated.
            postedSalesAccountEntries.Query.Filters.Add(new Sage.ObjectStore.Filter { Name = "DocumentGrossValue", FilterOperator = Sage.Common.Data.FilterOperator.NotEqualTo, Value = "DocumentAllocatedValue", BoundParameter = false });
            // Results are ordered by InstrumentDate.
            postedSalesAccountEntries.Query.Sorts.Add(new Sage.ObjectStore.Sort("InstrumentDate", false));

            return postedSalesAccountEntries;
        }

        /// <summary>
        /// Looks the entry up by URN alone. Returns null when no entry matches.
        /// </summary>
        public override LedgerDTO TransactionEnquiry(string reference, long urn)
        {
            Sage.Accounting.SalesLedger.PostedSalesAccountEntries posted = Sage.Accounting.SalesLedger.PostedSalesAccountEntriesFactory.Factory.CreateNew();
            posted.Query.Filters.Add(new Sage.ObjectStore.Filter("URN", urn));

            if (posted.IsEmpty)
            {
                return null;
            }

            // The cast throws InvalidCastException if PopulateLedger returns anything other than a
            // SalesInvoiceDTO.
            SalesInvoiceDTO ledgerDTO = (SalesInvoiceDTO)PopulateLedger(posted.First,null);

            // The project analysis argument may be null when the entry has no project costing
            // transactions.
            PopulateDetails(posted.First, ledgerDTO, GetProjectAnalysisDetails(posted.First));

            return ledgerDTO;
        }

        /// <summary>
        /// Gives null instead of an empty collection, so callers test for null rather than for
        /// IsEmpty.
        /// </summary>
        private Sage.Accounting.ProjectCosting.PCCostRevenueTransactionViews GetProjectAnalysisDetails(Sage.Accounting.SalesLedger.PostedSalesAccountEntry postedEntry)
        {
            Sage.Accounting.ProjectCosting.PCCostRevenueTransactionViews pCCostRevenueTransactionViews = Sage.Accounting.ProjectCosting.PCProjectEnquiryCoordinatorFactory.Factory.CreateNew().GetCostRevenueTransactionsViewsForFinancialEnquiries(postedEntry.URN);

            if (!pCCostRevenueTransactionViews.IsEmpty)
            {
                return pCCostRevenueTransactionViews;
            }

            return null;
        }

        /// <summary>
        /// True when at least one posted entry for the customer matches both the exact date and
        /// InstrumentNo, for example account A1, reference INV10, 1 March.
        /// </summary>
        public override bool IsTransactionExists(string account, string reference, DateTime transactionDate)
        {
            Sage.Accounting.SalesLedger.Customer customer = GetCustomer(account);

            Sage.Accounting.SalesLedger.PostedSalesAccountEntries posted = Sage.Accounting.SalesLedger.PostedSalesAccountEntriesFactory.Factory.CreateNew();
            posted.Query.Filters.Add(new Sage.ObjectStore.Filter("SLCustomerAccountID", customer.PrimaryKey.GetDbKey()));
            posted.Query.Filters.Add(new Sage.ObjectStore.Filter("InstrumentDate", transactionDate));
            posted.Query.Filters.Add(new Sage.ObjectStore.Filter("InstrumentNo", reference));
            posted.Find();

            return !posted.IsEmpty;
        }

        /// <summary>
        /// Same check as IsTransactionExists, except the reference is compared with
        /// SecondReferenceNo instead of InstrumentNo.
        /// </summary>
        public override bool IsSecondTransactionExists(string account, string reference, DateTime transactionDate)
        {
            Sage.Accounting.SalesLedger.Customer customer = GetCustomer(account);

            Sage.Accounting.SalesLedger.PostedSalesAccountEntries posted = Sage.Accounting.SalesLedger.PostedSalesAccountEntriesFactory.Factory.CreateNew();
            posted.Query.Filters.Add(new Sage.ObjectStore.Filter("SLCustomerAccountID", customer.PrimaryKey.GetDbKey()));
            posted.Query.Filters.Add(new Sage.ObjectStore.Filter("InstrumentDate", transactionDate));
            posted.Query.Filters.Add(new Sage.ObjectStore.Filter("SecondReferenceNo", reference));
            posted.Find();

            return !posted.IsEmpty;
        }

        /// <summary>
        /// Factory hook that lets the base class create sales-typed detail lines.
        /// </summary>
        protected override Prilelia.Sage200.Finance.Server.Types.LedgerDetailDTO GetLedgerDetailDTO()
        {
            return new SalesInvoiceDetailDTO();
        }

        /// <summary>
        /// Factory hook for the header DTO; TransactionEnquiry's cast relies on PopulateLedger
        /// producing this sales type.
        /// </summary>
        protected override LedgerDTO GetLedgerDTO()
        {
            return new SalesInvoiceDTO();
        }

        /// <summary>
        /// Custom fields are copied only when CustomFieldsSupport is set; otherwise the DTO keeps
        /// only the standard values.
        /// </summary>
        protected override void PopulateExtraLedgerValues(Sage.Accounting.TradeLedger.PostedTradingAccountEntry entry, LedgerDTO ledgerDTO)
        {
            if (CustomFieldsSupport != null)
            {
                CustomFieldsSupport.CopyDataFromSageObject(entry, ledgerDTO);
            }
        }

        public static SalesInvoiceSDAO GetInstance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new SalesInvoiceSDAO();
                }
                return _instance;
            }
        }
    }
}
