/*
 * Builds the purchase returns container from the return Excelerator bindings in the purchase order
 * namespace, then shared client bindings, then purchase returns standard bindings.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.PurchaseOrder;
using Prilelia.Sage200.PurchaseOrder.Server;

namespace Prilelia.Excelerator.Sage200.Standard.PurchaseReturns
{
    public class PurchaseReturnsObjectBindings : Module
    {

        /// <summary>
        /// The last registration wins under Autofac defaults, so the standard returns module
        /// overrides overlapping services.
        /// </summary>
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new Prilelia.Excelerator.Sage200.PurchaseOrder.PurchaseReturnObjectBindings());
            builder.RegisterModule(new StandardClientObjectBindings());
            builder.RegisterModule(new PurchaseReturnsStandardObjectBindings());
        }
    }
}
