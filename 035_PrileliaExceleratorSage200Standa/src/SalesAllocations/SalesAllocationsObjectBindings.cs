/*
 * Assembles the sales allocations container from shared client bindings, the allocation standard
 * bindings and the allocation Excelerator bindings.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.SalesLedgerAllocation;
using Prilelia.Sage200.SalesLedgerAllocation.Server;

namespace Prilelia.Excelerator.Sage200.Standard.SalesAllocations
{
    public class SalesAllocationsObjectBindings : Module
    {

        /// <summary>
        /// Order matters where modules overlap: Autofac resolves the last registration by default,
        /// so the Excelerator allocation module, added last, takes precedence.
        /// </summary>
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new StandardClientObjectBindings());
            builder.RegisterModule(new SalesLedgerAllocationStandardObjectBindings());
            builder.RegisterModule(new Prilelia.Excelerator.Sage200.SalesLedgerAllocation.SalesLedgerAllocationObjectBindings());

        }
    }
}
