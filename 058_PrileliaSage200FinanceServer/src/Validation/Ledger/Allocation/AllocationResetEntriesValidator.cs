/*
 * Abstract validator base for trader allocation DTOs that adds no checks or members to
 * DTOValidatorBase.
 */
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation
{
    public abstract class AllocationResetEntriesValidator : DTOValidatorBase<TraderAllocationBaseDTO>
    {
        protected AllocationResetEntriesValidator()
        {
        }
    }
}
