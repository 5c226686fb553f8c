/*
 * Builds the Customers container from the customers Excelerator module plus the shared client and
 * standard modules.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.Customers;
using Prilelia.Sage200.Customers.Server;

namespace Prilelia.Excelerator.Sage200.Standard
{
    public class CustomersObjectBindings : Module
    {
        

        protected override void Load(ContainerBuilder builder)
        {
            // Written in full because this class's own name would otherwise shadow the imported
            // one.
            builder.RegisterModule(new Prilelia.Excelerator.Sage200.Customers.CustomersObjectBindings());
            builder.RegisterModule(new StandardClientObjectBindings());
            builder.RegisterModule(new StandardObjectBindings());

        }
    }
}
