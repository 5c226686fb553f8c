/*
 * Registers the purchase invoice Excelerator bindings, then the shared client bindings, then the
 * standard bindings; the shared client module adds the Excel bindings and the BusinessAPI
 * activation hook.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.PLInvoice;
using Prilelia.Sage200.PLInvoice.Server;

namespace Prilelia.Excelerator.Sage200.Standard.PLInvoices
{
    public class PLInvoicesObjectBindings : Module
    {

        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new PLInvoiceExceleratorObjectBindings());
            builder.RegisterModule(new StandardClientObjectBindings());
            builder.RegisterModule(new StandardObjectBindings());
        }
    }
}
