/*
 * Autofac module that first applies the base module's registrations, then ObjectBindings, and then
 * an IMetaDataSource factory.
 */
using Autofac;
using Prilelia.Sage200.Finance.Server;
using Prilelia.API.Types.Interfaces;

namespace Prilelia.Sage200.Stock.Server
{
    public class StandardObjectBindings : S200ServerModule
    {
        protected override void Load(ContainerBuilder builder)
        {
            base.Load(builder);
            builder.RegisterModule(new ObjectBindings());

            // The factory ignores any resolve parameters and returns a new MetaDataSource each
            // time it is resolved.
            builder.Register<IMetaDataSource>((c, p) => new MetaDataSource());
        }
    }
}
