/*
 * Clears allocation state on a sales allocation adjustment before filtering. Each credit and debit
 * entry loses its allocation handler, and then the adjustment resets the handlers of its sales
 * debit and sales credit entries.
 */
using Prilelia.API.Common.Validation;
using Prilelia.API.Types;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.TradeLedger;

namespace Prilelia.Sage200.SalesLedgerAllocation.Server.Validation
{
    public class SalesEntriesReset : AllocationResetEntriesValidator
    {
        protected override bool InternalValidate(TraderAllocationBaseDTO objectToValidate)
        {
            Ensure.IsNotNull<object>("SageAllocationObject", objectToValidate.SageAllocationObject);
            // The cast throws InvalidCastException if the object is not a
            // SalesAllocationAdjustment.
            SalesAllocationAdjustment SageObject = (SalesAllocationAdjustment)objectToValidate.SageAllocationObject;
            Ensure.IsNotNull<SalesAllocationAdjustment>("SalesAllocationAdjustment", SageObject);

            // Handlers are detached from every entry before the adjustment's reset calls run on
            // the sales entry collections.
            foreach (TradingAllocationEntryView creditEntry in SageObject.CreditEntries)
            {
                creditEntry.AllocateThisTimeHelper.AllocationHandler = null;
            }
            foreach (TradingAllocationEntryView debitEntry in SageObject.DebitEntries)
            {
                debitEntry.AllocateThisTimeHelper.AllocationHandler = null;
            }

            SageObject.ResetDebitAllocationHandler(SageObject.SalesDebitEntries);
            SageObject.ResetCreditAllocationHandler(SageObject.SalesCreditEntries);
            return true;
        }
    }
}
