/*
 * Gives ExceleratorFactory a new PurchaseReturnsObjectBindings module on each read; returns reuse
 * the purchase order namespaces.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.PurchaseOrder;
using Prilelia.Sage200.PurchaseOrder.Server;

namespace Prilelia.Excelerator.Sage200.Standard.PurchaseReturns
{
    public class Factory : ExceleratorFactory
    {
        protected override Module ObjectConfiguration => new PurchaseReturnsObjectBindings();
    }
}
