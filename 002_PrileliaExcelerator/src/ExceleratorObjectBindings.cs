/*
 * Registers the configuration type under both of its configuration interfaces and adds the core
 * bindings module, so one registration serves both services.
 */
using Autofac;
using Prilelia.Excelerator.Configuration;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Types.Configuration;

namespace Prilelia.Excelerator
{
    public class ExceleratorObjectBindings : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterType<ExConfiguration>().As<IExConfiguration>().As<ISpreadsheetIOConfigurationProvider>();
            builder.RegisterModule(new ExceleratorCoreObjectBindings());
        }
    }
}
