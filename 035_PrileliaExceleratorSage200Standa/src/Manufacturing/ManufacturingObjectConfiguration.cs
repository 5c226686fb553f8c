/*
 * Registers standard bindings, then shared client bindings, then manufacturing bindings; for any
 * service registered twice, Autofac's default picks the last registration, so manufacturing wins
 * overlaps.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.Manufacturing;
using Prilelia.Sage200.Manufacturing.Server;

namespace Prilelia.Excelerator.Sage200.Standard.Manufacturing
{
    public class ManufacturingObjectConfiguration : Module
    {

        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new StandardObjectBindings());
            builder.RegisterModule(new StandardClientObjectBindings());
            builder.RegisterModule(new ManufacturingObjectBindings());
        }
    }
}
