/*
 * Adds nothing to AllocationResetEntriesValidator, so sales debit entries reset with its inherited
 * behaviour unchanged.
 */
using Prilelia.Sage200.Common.Validation;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation;
using Prilelia.Sage200.Validation;

namespace Validation
{
    public class SalesDebitEntriesReset : AllocationResetEntriesValidator
    {
    }
}
