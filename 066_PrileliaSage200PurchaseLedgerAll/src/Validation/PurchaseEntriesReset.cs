/*
 * Clears and rebinds the allocation handlers on a purchase allocation adjustment's credit and
 * debit entries. It runs after the debit and credit filters in the detail filter group.
 */
using Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.TradeLedger;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.API.Types;

namespace Prilelia.Sage200.PurchaseLedgerAllocation.Server.Validation
{
    public class PurchaseEntriesReset : AllocationResetEntriesValidator
    {
        protected override bool InternalValidate(TraderAllocationBaseDTO objectToValidate)
        {
            // The adjustment must already be attached to the DTO. A null here stops validation
            // before the cast.
            Ensure.IsNotNull("SageAllocationObject", objectToValidate.SageAllocationObject);

            // A direct cast, so an adjustment of any other type throws InvalidCastException.
            var allocationPersistentObject = (PurchaseAllocationAdjustment)objectToValidate.SageAllocationObject;

            Ensure.IsNotNull("SalesAllocationAdjustment", allocationPersistentObject);
            // Every entry's AllocateThisTimeHelper is first cleared of its handler, so the reset
            // calls below start from entries with nothing attached.
            foreach (TradingAllocationEntryView creditEntryView in allocationPersistentObject.CreditEntries)
            {
                creditEntryView.AllocateThisTimeHelper.AllocationHandler = null;
            }

            // The same clearing for debit entries, done before either reset call.
            foreach (TradingAllocationEntryView debitEntryView in allocationPersistentObject.DebitEntries)
            {
                debitEntryView.AllocateThisTimeHelper.AllocationHandler = null;
            }

            allocationPersistentObject.ResetDebitAllocationHandler(allocationPersistentObject.PurchaseDebitEntries);//(recalculates debitTotalValueHelpers bindings for current active rows)
            allocationPersistentObject.ResetCreditAllocationHandler(allocationPersistentObject.PurchaseCreditEntries);//(recalculates creditTotalValueHelpers bindings for current active rows)


            // Reaching this line always reports success; failures show up only as exceptions
            // above.
            return true;
        }
    }
}
