/*
 * Top-level module: applies the base S200ServerModule registrations, adds the metadata source,
 * then registers the customer ObjectBindings module.
 */
using Autofac;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Server.Types.Interfaces;

// ReSharper disable once CheckNamespace

namespace Prilelia.Sage200.Customers.Server
{
    public class StandardObjectBindings : S200ServerModule
    {
        /// <inheritdoc />
        protected override void Load(ContainerBuilder builder)
        {
            base.Load(builder);

            builder.Register((c, p) => new MetaDataSource())
                .As<IMetaDataSource>();

            // Registered after base.Load, so for a service registered in both, Autofac's
            // last-registered default wins.
            builder.RegisterModule(new ObjectBindings());
        }
    }
}
