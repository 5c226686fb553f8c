/*
 * Purchase ledger side of the ledger invoice reader: it points the shared query and mapping code
 * at supplier entries, the PLSupplierAccountID column and the purchase control account, and it
 * creates purchase invoice DTOs. Suppliers are looked up by reference through the injected
 * supplier DAO.
 */
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting;
using Sage.Accounting.ProjectCosting;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.TradeLedger;
using System;

namespace Prilelia.Sage200.Finance.Server.LedgerInvoice
{
    using Trader = Sage.Accounting.TradeLedger.Trader;

    public class PLInvoiceSDAO : LedgerInvoiceSDAO
    {
        #region Abstract implementations

        #region Fields
        /// <summary>
        /// Supplier lookup that GetTrader uses to turn an account reference into a supplier.
        /// </summary>
        private ISupplierDAO _supplierDAO;
        #endregion

        public PLInvoiceSDAO(IDAOServiceAggregate daoServiceAggregate, ISupplierDAO supplierDAO, ICacheManager cacheManager)
            : base(daoServiceAggregate, cacheManager)
        {
            _supplierDAO = supplierDAO;
        }
        public Supplier GetSupplier(string reference)
        {
            return this._supplierDAO.GetSupplier(reference);
        }
        protected override string AccountIDName => "PLSupplierAccountID";

        protected override Func<PostedTradingAccountEntries> PostedAccountEntriesFactory => PostedPLEntriesFactory.Factory.CreateNew;

        protected override Func<PostedTradingAccountEntry> PostedAccountEntryFactory => PostedPLEntryFactory.Factory.CreateNew;
        protected override ControlNominalCodeTypeEnum ControlNominalCodeType => ControlNominalCodeTypeEnum.PurchaseLedger;
        protected override LedgerDetailDTO GetLedgerDetailDTO()
        {
            return new PLInvoiceDetailDTO();
        }

        protected override LedgerDTO GetLedgerDTO()
        {
            return new PLInvoiceDTO();
        }

        /// <summary>
        /// Purchase entries need nothing beyond the base header fields, so nothing is added.
        /// </summary>
        protected override void PopulateExtraLedgerValues(PostedTradingAccountEntry entry, LedgerDTO ledgerDTO)
        {
        }

        protected override Trader GetTrader(string reference)
        {
            return this.GetSupplier(reference);
        }
        /// <summary>
        /// Empty project views are returned as null, so PopulateDetails adds no project lines for
        /// the entry.
        /// </summary>
        protected override PCCostRevenueTransactionViews GetProjectAnalysisDetails(PostedTradingAccountEntry postedEntry)
        {
            PCCostRevenueTransactionViews postedEntries = PCProjectEnquiryCoordinatorFactory.Factory.CreateNew().GetCostRevenueTransactionsViewsForFinancialEnquiries(postedEntry.URN);
            if (!postedEntries.IsEmpty)
            {
                return postedEntries;
            }
            return null;
        }
        #endregion
    }
}
