/*
 * Tells the shared credit filter which purchase ledger field names and entry-view collection to
 * use when it picks credit entries.
 */
using Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.TradeLedger;
using Sage.ObjectStore;

namespace Prilelia.Sage200.PurchaseLedgerAllocation.Server.Validation
{
    public class PurchaseCreditFilterValidator : CreditFilter
    {
        protected override string TraderDbKeyIdFieldName
        {
            // The supplier account key field that the base filter uses to find the trader's
            // entries.
            get { return "PLSupplierAccountID"; }
        }

        protected override string CreditEntryViewsFieldName
        {
            // The name of the adjustment's collection that holds credit entry views.
            get { return "PurchaseCreditEntries"; }
        }

        protected override string PostedTransactionFieldName
        {
            // The posted supplier transaction ID field, which is also the field
            // PurchaseAllocationFinalValidator compares.
            get { return "PLPostedSupplierTranID"; }
        }

        protected override TradingAllocationEntryViews CreateEntryViews()
        {
            // Each call returns a new, empty purchase entry views collection.
            return new PurchaseAllocationEntryViews();
        }
    }
}
