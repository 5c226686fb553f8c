/*
 * Assembles the invoicing container: shared client bindings first, then the invoicing standard
 * module, then the invoicing Excelerator module.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.Invoicing;
using Prilelia.Sage200.Invoicing.Server;

namespace Prilelia.Excelerator.Sage200.Standard.Invoicing
{
    public class InvoicingFactoryObjectBindings : Module
    {

        /// <summary>
        /// Order matters only where modules overlap: Autofac's default last-registration-wins rule
        /// lets the Excelerator module override earlier services.
        /// </summary>
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new StandardClientObjectBindings());
            builder.RegisterModule(new InvoicingStandardObjectBindings());
            builder.RegisterModule(new Prilelia.Excelerator.Sage200.Invoicing.InvoicingObjectBindings());
        }
    }
}
