/*
 * Supplies the purchase-ledger queries and DTO types behind the overrides of the shared
 * LedgerInvoiceSDAO base class. Each supplier-scoped query first resolves the account reference to
 * a Supplier, then filters PostedPurchaseAccountEntries by that supplier's database key plus date,
 * reference or balance conditions. The duplicate checks match either the instrument number or the
 * second reference. The enquiry instead finds an entry by URN and attaches project costing views.
 * One shared instance is exposed through GetInstance.
 */
#region Using Directives

using System;
using Prilelia.Sage200.Finance.Server.LedgerInvoice;
using Prilelia.Sage200.Finance.Server.Types;
using Sage.Accounting;
using Sage.Accounting.TradeLedger;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.ProjectCosting;
using Sage.ObjectStore;
using Sage.Common.Data;
using Sage.Common.DataAccess;

#endregion

namespace Prilelia.Sage200.PLInvoice.Server {


    public class PLInvoiceSDAO : LedgerInvoiceSDAO, IPLInvoiceSDAO {

         #region fields

        private static PLInvoiceSDAO _instance;

        #endregion

        #region constructors

        public PLInvoiceSDAO() {
        }

        #endregion

        #region properties

        /// <summary>
        /// Created on the first read and returned on every later read, so all callers share one
        /// object.
        /// </summary>
        public static PLInvoiceSDAO GetInstance {
            get {
                if (_instance == null) {
                    _instance = new PLInvoiceSDAO();
                }
                return _instance;
            }
        }

        #endregion

        #region methods

        /// <summary>
        /// Reports whether the supplier already has a posted entry with this instrument number on
        /// exactly this instrument date. An entry with the same number on another date does not
        /// count.
        /// </summary>
        public override Boolean IsTransactionExists(string account, string reference, DateTime transactionDate) {
            Supplier supplier = GetSupplier(account);

            PostedPurchaseAccountEntries entries = PostedPurchaseAccountEntriesFactory.Factory.CreateNew();
            entries.Query.Filters.Add(new Filter("PLSupplierAccountID", supplier.PrimaryKey.GetDbKey()));
            entries.Query.Filters.Add(new Filter("InstrumentDate", transactionDate));
            entries.Query.Filters.Add(new Filter("InstrumentNo", reference));
            entries.Find();

            return !entries.IsEmpty;

        }

        /// <summary>
        /// Same check as IsTransactionExists, but the reference is matched against the second
        /// reference number instead of the instrument number.
        /// </summary>
        public override Boolean IsSecondTransactionExists(String account, String reference, DateTime transactionDate) {
            Supplier supplier = GetSupplier(account);

            PostedPurchaseAccountEntries entries = PostedPurchaseAccountEntriesFactory.Factory.CreateNew();
            entries.Query.Filters.Add(new Filter("PLSupplierAccountID", supplier.PrimaryKey.GetDbKey()));
            entries.Query.Filters.Add(new Filter("InstrumentDate", transactionDate));
            entries.Query.Filters.Add(new Filter("SecondReferenceNo", reference));
            entries.Find();

            return !entries.IsEmpty;
        }

        /// <summary>
        /// The base class calls these hooks to get the DTO objects it fills; here they return the
        /// purchase-invoice types.
        /// </summary>
        protected override LedgerDetailDTO GetLedgerDetailDTO() {
            return new PLInvoiceDetailDTO();
        }

        protected override LedgerDTO GetLedgerDTO() {
            return new PLInvoiceDTO();
        }

        protected override void PopulateExtraLedgerValues(PostedTradingAccountEntry entry, LedgerDTO ledgerDTO) {
            
        }

        /// <summary>
        /// Builds the query for the supplier's posted invoices but does not call Find; the returned
        /// collection carries the filters and sort.
        /// </summary>
        protected override PostedTradingAccountEntries GetTransactions(String accountReference) {
            Supplier supplier = GetSupplier(accountReference);

            PostedPurchaseAccountEntries entries = PostedPurchaseAccountEntriesFactory.Factory.CreateNew();
            entries.Query.Filters.Add(new Filter("PLSupplierAccountID", supplier.PrimaryKey.GetDbKey()));
            // With BoundParameter off, the value goes into the query as written rather than as a
            // parameter, so gross value is compared with the DocumentAllocatedValue column. An
            // entry with 100.00 gross and 100.00 allocated is therefore left out.
            entries.Query.Filters.Add(new Filter {
                Name = "DocumentGrossValue",
                FilterOperator = FilterOperator.NotEqual,
                Value = "DocumentAllocatedValue",
                BoundParameter = false
            });
            entries.Query.Sorts.Add(new Sort("InstrumentDate", false));
            // Keeps only invoice entries and drops every other trading entry type.
            entries.Query.Filters.Add(new Filter("EntryType", TradingAccountEntryTypeEnum.TradingAccountEntryTypeInvoice));

            return entries;
        }

        public override LedgerDTO TransactionEnquiry(string accountReference, long urn) {

            PostedPurchaseAccountEntries postedEntries = PostedPurchaseAccountEntriesFactory.Factory.CreateNew();
            // First is read below; if no entry has this URN null is returned.
            postedEntries.Query.Filters.Add(new Filter("URN", urn));
            if (postedEntries.First == null) {
                return null;
            }

            // The header DTO is built first because PopulateDetails writes into it. The project
            // analysis argument may be null.
            LedgerDTO ledgerDTO = PopulateLedger(postedEntries.First, null);
            PopulateDetails(postedEntries.First, ledgerDTO, GetProjectAnalysisDetails(postedEntries.First));
            return ledgerDTO;
        }

        /// <summary>
        /// Fetches the project costing cost/revenue views tied to the entry's URN. When there are
        /// none it returns null instead of an empty collection.
        /// </summary>
        private PCCostRevenueTransactionViews GetProjectAnalysisDetails(PostedPurchaseAccountEntry postedEntry) {

            PCCostRevenueTransactionViews revenueTransactionViews;
            PCProjectEnquiryCoordinator enquiryCoordinator = PCProjectEnquiryCoordinatorFactory.Factory.CreateNew();
            var views = enquiryCoordinator.GetCostRevenueTransactionsViewsForFinancialEnquiries(postedEntry.URN);

            if (!views.IsEmpty) {
                revenueTransactionViews = views;
            } else {
                revenueTransactionViews = null;
            }

            return revenueTransactionViews;
        }

        /// <summary>
        /// Makes the base lookup public to satisfy IPLInvoiceSDAO, leaving how the reference is
        /// resolved entirely to the base class.
        /// </summary>
        public Supplier GetSupplier(string reference) {
            return base.GetSupplier(reference);
        }

        #endregion
    }
}
