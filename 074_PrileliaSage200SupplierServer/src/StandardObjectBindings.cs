using Autofac;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Finance.Server;

namespace Prilelia.Sage200.Supplier.Server
{
    /// <summary>
    /// The supplier module's server bindings, as 035's Suppliers factory and the printing program
    /// load them.
    /// </summary>
    public class StandardObjectBindings : S200ServerModule
    {
        /// <inheritdoc />
        protected override void Load(ContainerBuilder builder)
        {
            base.Load(builder);

            builder.Register((c, p) => new MetaDataSource())
                .As<IMetaDataSource>();

            builder.RegisterModule(new ObjectBindings());
        }
    }
}
