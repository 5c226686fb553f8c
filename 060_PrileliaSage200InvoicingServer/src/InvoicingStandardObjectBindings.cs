/*
 * Autofac module that loads the base server module and then the invoicing bindings, and registers
 * a new InvoicingMetaDataSource as IMetaDataSource on each resolution.
 */
using Autofac;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Finance.Server;

namespace Prilelia.Sage200.Invoicing.Server
{
    public class InvoicingStandardObjectBindings : S200ServerModule
    {
        protected override void Load(ContainerBuilder builder)
        {
            base.Load(builder);

            builder.RegisterModule(new InvoicingObjectBindings());

            builder.Register((c, p) => (IMetaDataSource)new InvoicingMetaDataSource());
        }
    }
}
