/*
 * Provides ExceleratorFactory with the supplier price list module; ObjectBindings resolves to the
 * class in this namespace, which wins over the imported namespaces.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.Standard.SupplierPriceList;
using Prilelia.Excelerator.Sage200.SupplierPriceList;
using Prilelia.Sage200.SupplierPriceList.Server;

namespace Prilelia.Excelerator.Sage200.Standard.SupplierPriceList
{
    public class Factory : ExceleratorFactory
    {
        protected override Module ObjectConfiguration => new ObjectBindings();
    }
}
