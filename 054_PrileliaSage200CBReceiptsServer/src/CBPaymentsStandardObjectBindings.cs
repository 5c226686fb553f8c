/*
 * Top-level Autofac module for the payments server: registering it pulls in the payment bindings,
 * and through them the shared ones, then adds the browse metadata provider and the payment
 * metadata source.
 */
using Autofac;
using Prilelia.API.Common;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.BrowseMetadata;
using Prilelia.Sage200.Finance.Types.BrowseMetadata;

namespace Prilelia.Sage200.CBReceipts.Server
{
    public class CBPaymentsStandardObjectBindings : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new CBPaymentObjectBindings());
            
            //Payment helpers
            builder.RegisterType<BrowseMetadataProvider>().As<IBrowseMetadataProvider>();

            builder.RegisterType<CBPaymentssMetaDataSource>().As<IMetaDataSource>();
        }
    }
}
