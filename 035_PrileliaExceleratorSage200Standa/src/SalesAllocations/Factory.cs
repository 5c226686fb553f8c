/*
 * Gives ExceleratorFactory a fresh SalesAllocationsObjectBindings module covering sales ledger
 * allocation on each read.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.SalesLedgerAllocation;
using Prilelia.Sage200.SalesLedgerAllocation.Server;

namespace Prilelia.Excelerator.Sage200.Standard.SalesAllocations
{
    public class Factory : ExceleratorFactory
    {
        protected override Module ObjectConfiguration => new SalesAllocationsObjectBindings();
    }
}
