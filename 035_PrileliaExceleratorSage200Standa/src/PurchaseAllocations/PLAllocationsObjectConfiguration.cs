/*
 * Builds the purchase allocations container from shared client bindings, then standard bindings,
 * then allocation bindings.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.PurchaseOrder;
using Prilelia.Sage200.PurchaseLedgerAllocation.Server;

namespace Prilelia.Excelerator.Sage200.Standard.PurchaseAllocations
{
    public class PLAllocationsObjectConfiguration : Module
    {

        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new StandardClientObjectBindings());
            builder.RegisterModule(new StandardObjectBindings());
            // A partly qualified name, resolved against the enclosing namespaces to the
            // PurchaseLedgerAllocation namespace's ObjectBindings module.
            builder.RegisterModule(new PurchaseLedgerAllocation.ObjectBindings());
        }
    }
}
