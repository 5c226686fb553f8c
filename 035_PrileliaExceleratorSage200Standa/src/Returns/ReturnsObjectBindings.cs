/*
 * Composes the sales returns container from shared client bindings, the return standard bindings
 * and the sales return Excelerator bindings, registered last so they win overlaps.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.SalesOrder.Returns;
using Prilelia.Sage200.SalesOrder.Server;

namespace Prilelia.Excelerator.Sage200.Standard.Returns
{
    public class ReturnsObjectBindings : Module
    {

        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new StandardClientObjectBindings());
            builder.RegisterModule(new ReturnStandardObjectBindings());
            builder.RegisterModule(new SalesReturnObjectBindings());
        }
    }
}
