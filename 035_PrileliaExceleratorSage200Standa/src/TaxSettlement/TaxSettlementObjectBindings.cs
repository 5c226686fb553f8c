/*
 * Composes the tax settlement container from the tax settlement Excelerator module, the shared
 * client bindings and the standard bindings.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.TaxSettlement;
using Prilelia.Sage200.TaxSettlement.Server;


namespace Prilelia.Excelerator.Sage200.Standard.TaxSettlement
{
    public class TaxSettlementObjectBindings : Module
    {

        protected override void Load(ContainerBuilder builder)
        {
            // Named in full because the bare name would resolve to this class itself.
            builder.RegisterModule(new Prilelia.Excelerator.Sage200.TaxSettlement.TaxSettlementObjectBindings());
            builder.RegisterModule(new StandardClientObjectBindings());
            builder.RegisterModule(new StandardObjectBindings());
            
        }

    }
}
