/*
 * Supplies ExceleratorFactory with this namespace's SuppliersObjectBindings, new on every read,
 * which shadows the imported same-named type.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.Standard.Suppliers;
using Prilelia.Excelerator.Sage200.Suppliers;
using Prilelia.Sage200.Supplier.Server;

namespace Prilelia.Excelerator.Sage200.Standard.Suppliers
{
    public class Factory : ExceleratorFactory
    {
        protected override Module ObjectConfiguration => new SuppliersObjectBindings();
    }
}
