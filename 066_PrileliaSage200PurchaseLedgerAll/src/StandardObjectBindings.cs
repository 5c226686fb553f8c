using System;
using Autofac;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Server;

namespace Prilelia.Sage200.PurchaseLedgerAllocation.Server
{
    /// <summary>
    /// Object Bindings for Purchase Ledger Allocation
    /// </summary>
    public class StandardObjectBindings : Module
    {
        /// <summary>
        /// Load Purchase Modules into a Container
        /// </summary>
        protected override void Load(ContainerBuilder builder)
        {
            // Also registers the metadata source, which ObjectBindings alone does not provide.
            builder.RegisterModule(new ObjectBindings());
            builder.RegisterType<MetaDataSource>().As<IMetaDataSource>();
        }
    }
}
