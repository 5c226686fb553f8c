/*
 * Composes the sales order container from shared client bindings, sales order standard bindings
 * and the sales order Excelerator bindings.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.SalesOrder.Orders;
using Prilelia.Sage200.SalesOrder.Server;

namespace Prilelia.Excelerator.Sage200.Standard.SalesOrder
{
    public class SalesOrderObjectBindings : Module
    {

        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new StandardClientObjectBindings());
            builder.RegisterModule(new SalesOrderStandardObjectBindings());
            // The full name is required because the bare name would resolve to this very class in
            // the current namespace.
            builder.RegisterModule(new Prilelia.Excelerator.Sage200.SalesOrder.Orders.SalesOrderObjectBindings());
        }
    }
}
