/*
 * Autofac module that registers the browse parameter interfaces as aggregate services. A browse
 * constructor can then take one params object whose properties are resolved from the container,
 * instead of a long list of dependencies. It also binds the shared yes/no and date browse
 * implementations to their interfaces, and S200AddBrowseObjectsBase receives these through its
 * params object.
 */
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.Browse;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public class BrowseObjectBindings : Module
    {
        /// <summary>
        /// Override to add registrations to the container.
        /// </summary>
        /// <remarks>
        /// Note that the ContainerBuilder parameter is unique to this module.
        /// </remarks>
        /// <param name="builder">The builder through which components can be
        /// registered.</param>
        protected override void Load(ContainerBuilder builder)
        {
            // RegisterAggregateService generates a proxy that implements the interface and
            // resolves each property from the container, so each interface here must expose only
            // resolvable services.
            builder.RegisterAggregateService<INewBrowseParams>();
            builder.RegisterAggregateService<IBrowseServiceBaseParams>();
            builder.RegisterAggregateService<IBrowseServiceParams>();
            builder.RegisterAggregateService<ISTBrowseServiceParams>();
            builder.RegisterAggregateService<ISLBrowseServiceParams>();
            builder.RegisterAggregateService<IPLBrowseServiceParams>();
            builder.RegisterAggregateService<INLBrowseServiceParams>();
            builder.RegisterAggregateService<ISOPBrowseServiceParams>();
            builder.RegisterAggregateService<IPOPBrowseServiceParams>();
            builder.RegisterAggregateService<IBrowseExceleratorBaseParams>();
            builder.RegisterAggregateService<IS200AddBrowseObjectsParams>();


            // These use Autofac's default lifetime, so each resolve gives a new browse instance.
            builder.RegisterType<Prilelia.Excelerator.UI.BrowseCore.YesNoBrowse>().As<IYesNoBrowse>();
            builder.RegisterType<Prilelia.Excelerator.UI.BrowseCore.DateBrowse>().As<IDateBrowse>();
        }
    }
}
