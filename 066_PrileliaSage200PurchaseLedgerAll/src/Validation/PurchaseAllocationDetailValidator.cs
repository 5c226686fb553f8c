/*
 * Ties the shared allocation detail validation to the purchase ledger by supplying it with a
 * LedgerInvoiceSDAO, which the bindings resolve to PLInvoiceSDAO.
 */
using Prilelia.API.Types;
using Prilelia.Sage200.Finance.Server.LedgerInvoice;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation;
using Sage.Accounting.TradeLedger;
using Sage.ObjectStore;

namespace Prilelia.Sage200.PurchaseLedgerAllocation.Server.Validation
{
    public class PurchaseAllocationDetailValidator : AllocationDetailValidator
    {
        public PurchaseAllocationDetailValidator(LedgerInvoiceSDAO ledgerInvoiceSDAO)
            : base(ledgerInvoiceSDAO)
        {
            
        }
    }
}
