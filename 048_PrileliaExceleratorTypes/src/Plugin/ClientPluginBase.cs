/*
 * Base for plugins that handle client plugin events through Autofac event handling and declare
 * which module types they serve.
 */
using System.Collections.Generic;
using Autofac.Events;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Types.Plugin
{
    public abstract class ClientPluginBase : IHandleEvent<IClientPluginEvent>
    {
        public abstract List<ModuleTypeEnum> ModuleTypes { get; }

        /// <param name="event"></param>
        public abstract void Handle(IClientPluginEvent @event);
    }
}
