/*
 * Supplies ExceleratorFactory with this namespace's PurchaseOrderObjectBindings, which takes
 * precedence over the imported class of the same name.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.PurchaseOrder;
using Prilelia.Sage200.PurchaseOrder.Server;
namespace Prilelia.Excelerator.Sage200.Standard.PurchaseOrder
{
    public class Factory : ExceleratorFactory
    {
        protected override Module ObjectConfiguration => new PurchaseOrderObjectBindings();
    }
}
