/*
 * Composes the nominal reconciliation container from the reconciliation Excelerator module, the
 * shared client module and the standard module.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.NominalReconciliation;
using Prilelia.Sage200.NominalReconciliation.Server;

namespace Prilelia.Excelerator.Sage200.Standard.NominalReconciliation
{
    public class NominalReconciliationFactoryObjectBindings : Module
    {

        /// <summary>
        /// StandardObjectBindings comes last, so under Autofac's default it overrides any service
        /// the earlier modules also register.
        /// </summary>
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new NominalReconciliationObjectBindings());
            builder.RegisterModule(new StandardClientObjectBindings());
            builder.RegisterModule(new StandardObjectBindings());
        }
    }
}
