/*
 * Gives ExceleratorFactory the ManufacturingObjectConfiguration module, which registers the
 * manufacturing services together with the shared ones.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.Manufacturing;
using Prilelia.Sage200.Manufacturing.Server;

namespace Prilelia.Excelerator.Sage200.Standard.Manufacturing
{
    public class Factory : ExceleratorFactory
    {
        protected override Module ObjectConfiguration => new ManufacturingObjectConfiguration();
    }
}
