using Autofac;
using Autofac.Events;
using Prilelia.API.Types.Core;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Licence.Online;
using Prilelia.Sage200.Server;

namespace Prilelia.Excelerator.Sage200.Printing
{
    /// <summary>
    /// A module's print container: what the add-in's shell gives a module's scope (eventing, the
    /// cache and the Standard licence check) with the module's server bindings T.
    /// </summary>
    public class ObjectBindings<T> : Module where T : Module, new()
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterEventing();
            builder.RegisterType<CacheManager>().As<ICacheManager>().SingleInstance();
            builder.RegisterType<StandardLicenceCheck>().As<ILicenceCheck>();
            builder.RegisterModule(new T());
        }
    }
}
