/*
 * Assembles the stock transfers container from shared client bindings, then the transfer
 * Excelerator bindings, then the transfer standard bindings.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.StockTransfers;
using Prilelia.Sage200.StockTransfers.Server;

namespace Prilelia.Excelerator.Sage200.Standard.StockTransfers
{
    public class StockTransferObjectBindings : Module
    {

        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new StandardClientObjectBindings());
            // Written in full because the simple name would resolve to this enclosing class
            // instead.
            builder.RegisterModule(new Prilelia.Excelerator.Sage200.StockTransfers.StockTransferObjectBindings());
            builder.RegisterModule(new StockTransfersStandardObjectBindings());
        }

    }
}
