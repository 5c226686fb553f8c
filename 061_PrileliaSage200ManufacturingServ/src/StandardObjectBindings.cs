using Autofac;
using Prilelia.API.Types;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Stock.Server;

namespace Prilelia.Sage200.Manufacturing.Server
{
    /// <summary>
    /// Autofac module that contains all of the module bindings
    /// </summary>
    public class StandardObjectBindings : Module 
    {
        /// <summary>
        /// Bind the module specific objects
        /// </summary>
        /// <param name="builder"></param>
        protected override void Load(ContainerBuilder builder)
        {
            // Pulls in every registration from ObjectBindings, then adds metadata.
            builder.RegisterModule(new ObjectBindings());
            // A new MetaDataSource is created on each resolve.
            builder.Register((c, p) => new MetaDataSource()).As<IMetaDataSource>();
        }
    }
}
