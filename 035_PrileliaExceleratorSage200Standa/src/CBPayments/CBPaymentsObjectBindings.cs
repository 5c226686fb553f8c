/*
 * Composes the cash book payments container from three modules; StandardClientObjectBindings adds
 * the Excel bindings and a hook that marks activated BusinessAPI instances as Excelerator.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.CBReceipts;
using Prilelia.Sage200.CBReceipts.Server;
namespace Prilelia.Excelerator.Sage200.Standard.CBPayments
{
    public class CBPaymentsObjectBindings : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new StandardClientObjectBindings());
            builder.RegisterModule(new CBPaymentsStandardObjectBindings());
            // The full name is needed because the simple name would resolve to this class in the
            // current namespace.
            builder.RegisterModule(new Prilelia.Excelerator.Sage200.CBReceipts.CBPaymentsObjectBindings());
        }
    }
}
