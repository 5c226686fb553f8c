/*
 * Registers shared client bindings, then standard bindings, then supplier price list bindings; the
 * last one registered wins any service that earlier modules also register.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.SupplierPriceList;
using Prilelia.Sage200.SupplierPriceList.Server;

namespace Prilelia.Excelerator.Sage200.Standard.SupplierPriceList
{
    public class ObjectBindings : Module
    {

        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new StandardClientObjectBindings());
            builder.RegisterModule(new StandardObjectBindings());
            builder.RegisterModule(new SupplierPriceListObjectBindings());
        }

    }
}
