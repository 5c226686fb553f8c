/*
 * Composes the purchase order container from the purchase order Excelerator bindings, the shared
 * client bindings and the purchase order standard bindings.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.PurchaseOrder;
using Prilelia.Sage200.PurchaseOrder.Server;

namespace Prilelia.Excelerator.Sage200.Standard.PurchaseOrder
{
    public class PurchaseOrderObjectBindings : Module
    {

        protected override void Load(ContainerBuilder builder)
        {
            // Qualified in full because this class's own name would otherwise resolve to itself.
            builder.RegisterModule(new Prilelia.Excelerator.Sage200.PurchaseOrder.PurchaseOrderObjectBindings());
            builder.RegisterModule(new StandardClientObjectBindings());
            builder.RegisterModule(new PurchaseOrderStandardObjectBindings());
        }

    }
}
