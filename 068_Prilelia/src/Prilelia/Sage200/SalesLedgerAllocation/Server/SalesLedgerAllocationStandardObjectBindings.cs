/*
 * Top-level module: it runs the base server registrations first, then adds the allocation bindings
 * and the metadata source on top of them.
 */
using Autofac;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Finance.Server;

namespace Prilelia.Sage200.SalesLedgerAllocation.Server
{
    public class SalesLedgerAllocationStandardObjectBindings : S200ServerModule
    {
        protected override void Load(ContainerBuilder builder)
        {
            base.Load(builder);
            builder.RegisterModule(new SalesLedgerAllocationObjectBindings());
            builder.RegisterType<MetaDataSource>().As<IMetaDataSource>();
        }
    }
}
