/*
 * Root Autofac module for the server: it runs the base S200ServerModule registrations first, then
 * adds the sales invoice bindings and the metadata source.
 */
using Autofac;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Finance.Server;

namespace Prilelia.Sage200.SLInvoices.Server
{
    public class StandardObjectBindings : S200ServerModule
    {
        protected override void Load(ContainerBuilder builder)
        {
            base.Load(builder);

            builder.RegisterModule(new SalesInvoiceObjectBindings());


            builder.RegisterType<MetaDataSource>().As<IMetaDataSource>();


        }
    }

}
