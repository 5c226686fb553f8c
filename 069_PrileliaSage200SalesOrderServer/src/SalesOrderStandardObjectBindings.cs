using Autofac;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.SOP;

namespace Prilelia.Sage200.SalesOrder.Server
{
    /// <summary>
    /// Displays the objects that can be bound to during processing. Uses Autofac - Look it up!
    /// </summary>
    public class SalesOrderStandardObjectBindings : S200ServerModule
    {
        /// <summary>
        /// Loads the sales order bindings and the sales order metadata as one module.
        /// </summary>
        protected override void Load(ContainerBuilder builder)
        {
            base.Load(builder);

            // The registration happens after base.Load, so these registrations override defaults
            // from S200ServerModule.
            builder.RegisterModule(new SalesOrdersObjectBindings());

            builder.RegisterType<SalesOrderMetaDataSource>().As<IMetaDataSource>();
        }
    }
}
