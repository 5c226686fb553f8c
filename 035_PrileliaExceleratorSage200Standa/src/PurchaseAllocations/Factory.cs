/*
 * Supplies ExceleratorFactory with PLAllocationsObjectConfiguration, which brings in purchase
 * ledger allocation bindings alongside the shared modules.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.PurchaseLedgerAllocation;
using Prilelia.Sage200.PurchaseLedgerAllocation.Server;
namespace Prilelia.Excelerator.Sage200.Standard.PurchaseAllocations
{
    public class Factory : ExceleratorFactory
    {
        protected override Module ObjectConfiguration => new PLAllocationsObjectConfiguration();
    }
}
