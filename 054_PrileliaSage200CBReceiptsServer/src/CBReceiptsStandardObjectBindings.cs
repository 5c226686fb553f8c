/*
 * Top-level Autofac module for the receipts server: registering it pulls in the receipt bindings,
 * and through them the shared ones, then adds the browse metadata provider and the receipt
 * metadata source.
 */
using Autofac;
using Prilelia.API.Common;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.BrowseMetadata;
using Prilelia.Sage200.Finance.Types.BrowseMetadata;

namespace Prilelia.Sage200.CBReceipts.Server
{
    public class CBReceiptsStandardObjectBindings : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new CBReceiptObjectBindings());

            //Payment helpers
            builder.RegisterType<BrowseMetadataProvider>().As<IBrowseMetadataProvider>();
            
            builder.RegisterType<CBReceiptsMetaDataSource>().As<IMetaDataSource>();
        }
    }
}
