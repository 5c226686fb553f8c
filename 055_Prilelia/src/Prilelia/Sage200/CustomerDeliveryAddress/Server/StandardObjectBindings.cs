/*
 * Top-level module that loads ObjectBindings and adds the metadata source describing the base
 * delivery address DTO.
 */
using Autofac;
using Prilelia.API.Types.Interfaces;

namespace Prilelia.Sage200.CustomerDeliveryAddress.Server
{
    /// <summary>
    /// Object bindings for the DI setup.
    /// </summary>
    public class StandardObjectBindings : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new ObjectBindings());

            builder.Register(_ => new MetaDataSource()).As<IMetaDataSource>();
        }
    }
}
