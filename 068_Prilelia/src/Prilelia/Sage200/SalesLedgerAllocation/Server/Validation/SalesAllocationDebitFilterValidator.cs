/*
 * Debit-side allocation filter for the sales ledger, supplying the base filter with the customer
 * key field, the debit entry collection field and sales entry views; unlike the credit filter, it
 * names no posted transaction field.
 */
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.TradeLedger;

namespace Prilelia.Sage200.SalesLedgerAllocation.Server.Validation
{
    public class SalesAllocationDebitFilterValidator : DebitFilter
    {
        protected override string TraderDbKeyIdFieldName
        {
            get
            {
                return "SLCustomerAccountID";
            }
        }
        protected override string DebitEntryViewsFieldName
        {
            get
            {
                return "SalesDebitEntries";
            }
        }

        protected override TradingAllocationEntryViews CreateEntryViews()
        {
            return new SalesAllocationEntryViews();
        }

        /// <summary>
        /// Passes straight to the base validation, so the sales debit filter validates exactly as
        /// the generic one does.
        /// </summary>
        protected override bool InternalValidate(TraderAllocationDTO objectToValidate)
        {
            return base.InternalValidate(objectToValidate);
        }
    }
}
