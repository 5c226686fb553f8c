/*
 * Loads the stock transfers bindings and adds MetaDataSource as the IMetaDataSource
 * implementation.
 */
using Autofac;
using Prilelia.API.Types.Interfaces;

namespace Prilelia.Sage200.StockTransfers.Server
{
    public class StockTransfersStandardObjectBindings : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new StockTransfersObjectBindings());
            builder.RegisterType<MetaDataSource>().As<IMetaDataSource>();
        }
    }
}
