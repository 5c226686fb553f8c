/*
 * Credit-side allocation filter for the sales ledger. The overrides give the base filter the field
 * names for the customer key, the credit entry collection and the posted transaction, and create
 * the sales-specific entry views for it to fill.
 */
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.TradeLedger;

namespace Prilelia.Sage200.SalesLedgerAllocation.Server.Validation
{
    public class SalesAllocationCreditFilterValidator : CreditFilter
    {
        protected override string TraderDbKeyIdFieldName
        {
            get
            {
                return "SLCustomerAccountID";
            }
        }
        protected override string CreditEntryViewsFieldName
        {
            get
            {
                return "SalesCreditEntries";
            }
        }
        protected override string PostedTransactionFieldName
        {
            get
            {
                return "SLPostedCustomerTranID";
            }
        }
        /// <summary>
        /// A new, empty view collection is returned on each call.
        /// </summary>
        protected override TradingAllocationEntryViews CreateEntryViews()
        {
            return new SalesAllocationEntryViews();
        }
    }
}
