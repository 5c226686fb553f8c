/*
 * Combines the price band standard bindings, the shared client bindings, and the UI and core price
 * band Excelerator modules.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.PriceBands;
using Prilelia.Excelerator.Sage200.PriceBands.UI;
using Prilelia.Sage200.PriceBands.Server;

namespace Prilelia.Excelerator.Sage200.Standard.PriceBands
{
    public class PriceBandsObjectBindings : Module
    {

        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new StandardPriceBandsObjectBindings());
            builder.RegisterModule(new StandardClientObjectBindings());
            // Both imported price band namespaces define ObjectBindings, so the simple name would
            // be ambiguous and each module is named in full.
            builder.RegisterModule(new Prilelia.Excelerator.Sage200.PriceBands.UI.ObjectBindings());
            builder.RegisterModule(new Prilelia.Excelerator.Sage200.PriceBands.ObjectBindings());
        }

    }
}
