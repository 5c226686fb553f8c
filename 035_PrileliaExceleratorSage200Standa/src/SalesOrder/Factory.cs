/*
 * Supplies ExceleratorFactory with this namespace's SalesOrderObjectBindings, which shadows the
 * imported class of the same name.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.SalesOrder.Orders;
using Prilelia.Sage200.SalesOrder.Server;

namespace Prilelia.Excelerator.Sage200.Standard.SalesOrder
{
    public class Factory : ExceleratorFactory
    {
        protected override Module ObjectConfiguration => new SalesOrderObjectBindings();
    }
}
