/*
 * Sales ledger side of the ledger invoice reader: it points the shared query and mapping code at
 * customer entries, the SLCustomerAccountID column and the sales control account, and it creates
 * sales invoice DTOs. Customers are resolved by reference through the injected customer DAO.
 * Custom field values are copied onto each DTO when custom field support has been set.
 */
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.SalesInvoice;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting;
using Sage.Accounting.ProjectCosting;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.TradeLedger;
using System;

namespace Prilelia.Sage200.Finance.Server.LedgerInvoice
{
    using Trader = Sage.Accounting.TradeLedger.Trader;

    public class SalesInvoiceSDAO : LedgerInvoiceSDAO
    {
        #region Abstract implementations

        #region Fields
        /// <summary>
        /// Customer lookup that GetTrader relies on to find the account for a reference.
        /// </summary>
        private readonly ICustomerDAO _customerDAO;
        #endregion

        public SalesInvoiceSDAO(IDAOServiceAggregate daoServiceAggregate, ICustomerDAO customerDAO, ICacheManager cacheManager)
            : base(daoServiceAggregate, cacheManager)
        {
            _customerDAO = customerDAO;
        }

        public Customer GetCustomer(string reference)
        {
            return this._customerDAO.GetCustomerData(reference);
        }

        protected override Trader GetTrader(string reference)
        {
            return this.GetCustomer(reference);
        }
        protected override ControlNominalCodeTypeEnum ControlNominalCodeType => ControlNominalCodeTypeEnum.SalesLedger;

        /// <summary>
        /// Returns null instead of an empty collection, so PopulateDetails skips project lines.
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
        protected override string AccountIDName => "SLCustomerAccountID";

        protected override Func<PostedTradingAccountEntries> PostedAccountEntriesFactory => PostedSLEntriesFactory.Factory.CreateNew;

        protected override Func<PostedTradingAccountEntry> PostedAccountEntryFactory => PostedSLEntryFactory.Factory.CreateNew;
        protected override LedgerDetailDTO GetLedgerDetailDTO()
        {
            return new SalesInvoiceDetailDTO();
        }

        protected override LedgerDTO GetLedgerDTO()
        {
            return new SalesInvoiceDTO();
        }

        /// <summary>
        /// Runs after the base header fields are set; without CustomFieldsSupport the DTO keeps
        /// only those fields.
        /// </summary>
        protected override void PopulateExtraLedgerValues(PostedTradingAccountEntry entry, LedgerDTO ledgerDTO)
        {
            if (CustomFieldsSupport != null)
            {
                CustomFieldsSupport.CopyDataFromSageObject(entry, ledgerDTO);
            }
        }
        #endregion
    }
}
