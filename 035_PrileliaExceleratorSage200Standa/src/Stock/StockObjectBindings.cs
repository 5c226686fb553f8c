/*
 * Builds the stock container from the stock Excelerator module, the standard bindings and the
 * shared client bindings.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.Stock;
using Prilelia.Sage200.Stock.Server;

namespace Prilelia.Excelerator.Sage200.Standard.Stock
{
    public class StockObjectBindings : Module
    {

        protected override void Load(ContainerBuilder builder)
        {
            // Qualified so it refers to the imported module rather than this same-named class.
            builder.RegisterModule(new Prilelia.Excelerator.Sage200.Stock.StockObjectBindings());
            builder.RegisterModule(new StandardObjectBindings());
            builder.RegisterModule(new StandardClientObjectBindings());
        }
    }
}
