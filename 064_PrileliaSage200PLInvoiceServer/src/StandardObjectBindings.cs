/*
 * Extends the shared server module by adding the purchase-invoice bindings and the invoice
 * metadata source, after the base registrations have loaded.
 */
using Autofac;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Finance.Server;

namespace Prilelia.Sage200.PLInvoice.Server
{
    public class StandardObjectBindings : S200ServerModule
    {
        protected override void Load(ContainerBuilder builder)
        {
            base.Load(builder);
            builder.RegisterModule(new PurchaseInvoiceObjectBindings());
            builder.RegisterType(typeof(MetaDataSource)).As<IMetaDataSource>();
        }
    }
}
