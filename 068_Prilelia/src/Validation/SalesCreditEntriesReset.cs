using Prilelia.Sage200.Common.Validation;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation;
using Prilelia.Sage200.Validation;

namespace Validation
{
    /// <summary>
    /// Sales Credit Entries Reset Validator
    /// </summary>
    public class SalesCreditEntriesReset : AllocationResetEntriesValidator
    {
    }
}
