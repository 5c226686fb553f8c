using Autofac;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Finance.Server;

namespace Prilelia.Sage200.SalesOrder.Server
{
    /// <summary>
    /// Displays the objects that can be bound to during processing. Uses Autofac - Look it up!
    /// </summary>
    public class ReturnStandardObjectBindings : S200ServerModule
    {
        /// <summary>
        /// Loads the return bindings and the return metadata as one module.
        /// </summary>
        protected override void Load(ContainerBuilder builder)
        {
            base.Load(builder);

            // The registration happens after base.Load, so these registrations override defaults
            // from S200ServerModule.
            builder.RegisterModule(new ReturnObjectBindings());

            builder.RegisterType<ReturnMetadataSource>().As<IMetaDataSource>();
        }
    }
}
