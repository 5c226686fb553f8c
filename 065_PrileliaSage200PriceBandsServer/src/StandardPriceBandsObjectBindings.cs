/*
 * Builds the standard price bands setup by registering the whole PriceBandsObjectBindings module
 * and a MetaDataSource as IMetaDataSource.
 */
using Autofac;
using Prilelia.API.Types.Interfaces;

namespace Prilelia.Sage200.PriceBands.Server;

public class StandardPriceBandsObjectBindings : Module
{
    protected override void Load(Autofac.ContainerBuilder builder)
    {
        base.Load(builder);

        builder.RegisterModule<PriceBandsObjectBindings>();

        // No lifetime is set, so each resolve builds a new MetaDataSource.
        builder.Register<IMetaDataSource>((_, _) => new MetaDataSource());
    }
}
