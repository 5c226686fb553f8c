/*
 * Server module that runs the base module's registrations first, then adds this assembly's
 * bindings and a metadata source that is built afresh on each resolve.
 */
using Autofac;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Types.NominalLedger;

namespace Prilelia.Sage200.NLJournals.Server
{
    public class StandardObjectBindings : S200ServerModule
    {
        protected override void Load(ContainerBuilder builder)
        {
            base.Load(builder);

            builder.RegisterModule(new ObjectBindings());

            builder.Register<IMetaDataSource>((c, p) => new MetaDataSource());
        }
    }
}
