/*
 * Base for server plugins that handle IServerPluginEvent through Autofac events; subclasses supply
 * their module types and handling.
 */
using Autofac.Events;
using Prilelia.DTO.Base;
using System.Collections.Generic;

namespace Prilelia.Server.Plugins
{
    public abstract class ServerPluginBase : IHandleEvent<IServerPluginEvent>
    {
        public abstract List<ModuleTypeEnum> ModuleTypes { get; }

        public abstract void Handle(IServerPluginEvent @event);
    }
}
