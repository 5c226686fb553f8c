/*
 * Builds each excelerator in its own child lifetime scope. The subclass's module, a scope-bound
 * event publisher and any customisation assembly modules are registered there, and then the
 * excelerator is resolved from that scope. The parent scope's GlobalEventHandler is given each
 * child's publisher, so global events reach every excelerator created so far. Subclasses supply
 * ObjectConfiguration and may hook BeforeCreateContext, which runs before the scope exists.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using Autofac;
using Autofac.Events;
using Prilelia.API.Types.Interfaces;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Types.Events;

namespace Prilelia.Excelerator
{
    public abstract class ExceleratorFactoryBase : IExceleratorFactory
    {
        public ExceleratorBase CreateExcelerator(ILifetimeScope currentScope)
        {
            var newScope = InternalCreateExcelerator(currentScope);

            return newScope;
        }

        protected virtual ExceleratorBase InternalCreateExcelerator(ILifetimeScope parentScope)
        {
            BeforeCreateContext();

            var childScope = parentScope.BeginLifetimeScope(
                b =>
                {
                    b.RegisterModule(ObjectConfiguration);
                    // The context's ILifetimeScope is the child scope here, so the publisher
                    // dispatches to handlers registered in that scope.
                    b.Register<IEventPublisher>((c, _) => new EventPublisher(c.Resolve<ILifetimeScope>()));

                    var pluginsPath = parentScope.Resolve<IPluginsPath>();

                    RegisterAssemblyModulesForCustomisation(b, pluginsPath);
                });

            // The parent's GlobalEventHandler must be resolvable. It keeps this child's publisher
            // so that global events are republished into the child scope.
            parentScope.Resolve<GlobalEventHandler>().AddChildPublisher(childScope.Resolve<IEventPublisher>());
            return childScope.Resolve<ExceleratorBase>();
        }

        private void RegisterAssemblyModulesForCustomisation(ContainerBuilder builder, IPluginsPath pluginsPath)
        {
            var customisationFiles = new List<string>();

            // With no customisation folder, nothing is loaded. Otherwise, files matching the plain
            // pattern come first and then the server pattern, and every module in each loaded
            // assembly is registered in the child scope.
            if (Directory.Exists(pluginsPath.GetCustomisationPluginPath()))
            {
                var allFiles = Directory.GetFiles(
                        pluginsPath.GetCustomisationPluginPath(),
                        "Prilelia.Sage200.*.Customization.dll")
                    .ToList();

                var serverFiles = Directory.GetFiles(
                        pluginsPath.GetCustomisationPluginPath(),
                        "Prilelia.Sage200.*.Customization.Server.dll")
                    .ToList();

                customisationFiles.AddRange(allFiles);
                customisationFiles.AddRange(serverFiles);
            }

            foreach (var file in customisationFiles)
            {
                builder.RegisterAssemblyModules(Assembly.LoadFrom(file));
            }
        }

        protected virtual void BeforeCreateContext()
        {
        }

        protected abstract Autofac.Module ObjectConfiguration { get; }

        public class GlobalEventHandler : IHandleEvent<IGlobalEvent>
        {
            private readonly List<IEventPublisher> _childPublishers;

            public GlobalEventHandler()
            {
                this._childPublishers = new List<IEventPublisher>();
            }

            public void AddChildPublisher(IEventPublisher childPublisher)
            {
                this._childPublishers.Add(childPublisher);
            }

            public void Handle(IGlobalEvent @event)
            {
                this._childPublishers.ForEach(x => x.Publish(@event));
            }
        }
    }
}
