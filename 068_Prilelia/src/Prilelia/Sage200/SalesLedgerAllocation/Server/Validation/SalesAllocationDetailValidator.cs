/*
 * Sales allocation detail validator that adds nothing to its base; its LedgerInvoiceSDAO
 * dependency resolves to SalesInvoiceSDAO through the module bindings.
 */
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server.LedgerInvoice;
using Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation;

namespace Prilelia.Sage200.SalesLedgerAllocation.Server.Validation
{
    public class SalesAllocationDetailValidator : AllocationDetailValidator
    {
        public SalesAllocationDetailValidator(LedgerInvoiceSDAO ledgerInvoiceSDAO) : base(ledgerInvoiceSDAO)
        {
        }
    }
}
