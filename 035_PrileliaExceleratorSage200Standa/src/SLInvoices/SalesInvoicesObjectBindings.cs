/*
 * Builds the sales invoice container from shared client bindings, then the sales invoice
 * Excelerator bindings, then the standard bindings.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.SalesInvoice;
using Prilelia.Sage200.SLInvoices.Server;

namespace Prilelia.Excelerator.Sage200.Standard.SLInvoices
{
    public class SalesInvoicesObjectBindings : Module
    {

        /// <summary>
        /// StandardObjectBindings registers last, so by Autofac's default it overrides any service
        /// the invoice bindings also register.
        /// </summary>
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new StandardClientObjectBindings());
            builder.RegisterModule(new Prilelia.Excelerator.Sage200.SalesInvoice.SalesInvoiceObjectBindings());
            builder.RegisterModule(new StandardObjectBindings());
        }

    }
}
