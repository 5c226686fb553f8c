/*
 * Gives the shared debit filter the purchase ledger supplier key field, the debit entries
 * collection name and a factory for purchase entry views.
 */
using Prilelia.API.Types;
using Prilelia.API.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.TradeLedger;
using Sage.ObjectStore;

namespace Prilelia.Sage200.PurchaseLedgerAllocation.Server.Validation
{
    public class PurchaseDebitFilterValidator : DebitFilter
    {
        protected override string TraderDbKeyIdFieldName
        {
            // The same supplier account key field the credit filter uses.
            get { return "PLSupplierAccountID"; }
        }

        protected override string DebitEntryViewsFieldName
        {
            // The name of the adjustment's collection that holds debit entry views.
            get { return "PurchaseDebitEntries"; }
        }

        protected override TradingAllocationEntryViews CreateEntryViews()
        {
            // Each call returns a new, empty collection.
            return new PurchaseAllocationEntryViews();
        }
    }
}
