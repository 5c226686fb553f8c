/*
 * Autofac module that wires up the stock-transfer excelerator. It first registers the finance,
 * browse and core excelerator modules. It then registers the stock-transfer service, browses,
 * options, metadata source and printing types under the abstractions that the shared base classes
 * resolve. Aggregate services let a constructor take one params interface whose properties are
 * resolved from the container.
 */
using Autofac;
using Autofac.Core;
using Autofac.Events;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types.Interfaces;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Excelerator.Sage200.Services.StockTransfers;
using Prilelia.Excelerator.Sage200.StockTransfers.Browses;
using Prilelia.Excelerator.Sage200.StockTransfers.Browses.Location;
using Prilelia.Excelerator.Sage200.StockTransfers.Browses.TransferredTo;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.Printing;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Excelerator.Sage200.StockTransfers;

public class StockTransferObjectBindings : Module
{
    protected override void Load(ContainerBuilder builder)
    {
        // Bindings - Modules
        builder.RegisterModule(new FinanceObjectBindings());
        builder.RegisterModule(new BrowseObjectBindings());
        builder.RegisterModule(new ExceleratorObjectBindings());
        
        builder.RegisterType<StockTransfersExceleratorService>().As<ExceleratorServicesBase>();

        builder.RegisterAggregateService<IExceleratorServicesBaseParams>();
        
        // Bindings - Browsers
        builder.RegisterType<LocationWarehouse>()
            .PropertiesAutowired();
        builder.RegisterType<TransferredToWarehouse>()
            .PropertiesAutowired();
        builder.RegisterType<LocationBin>();
        builder.RegisterType<TransferredToBin>();
        builder.RegisterType<BatchSerialNo>()
            .PropertiesAutowired();
        
        builder.RegisterType<StockTransfersOptionsService>().As<IOptionsConfigurationService>();

        // The excelerator is resolvable both by the name "Excelerator" and as ExceleratorBase. It
        // is shared within a lifetime scope, so every resolution in one scope gets the same
        // instance.
        builder.RegisterType<Excelerator>()
            .Named("Excelerator", typeof(Excelerator))
            .As<ExceleratorBase>()
            .InstancePerLifetimeScope();

        // TypedParameter matches by type. Any string parameter on the chosen constructor receives
        // "StockTransfersStockBrowseSettings".
        builder.RegisterType<StockItemBrowse>()
            .WithParameter(
                new TypedParameter(typeof(string), "StockTransfersStockBrowseSettings")
            );

        builder.RegisterType<StockTransfersAddBrowseObjects>()
            .PropertiesAutowired()
            .As<IAddExcelBrowseMetaData>();

        // ISageApplication is resolved once, when the metadata source is created. SageVersion
        // itself is read through the lambda each time it is invoked, so the source sees the
        // version current at that moment.
        builder.Register((ctx, _) =>
        {
            var sageApp = ctx.Resolve<Prilelia.API.Types.Interfaces.ISageApplication>();
            return new StockTransfersExcelMetadataSource(
                ctx.Resolve<IOptionsConfigurationService>(),
                () => sageApp.SageVersion);
        }).As<IExcelMetaDataSource>();

        builder.RegisterType<StockTransfersItemPrint>()
            .As<IItemPrint>();

        builder.RegisterAggregateService<IItemPrintParams>();
        // PrintItemSelection is registered as its own type. It is built from the stock browse
        // service's field query and metadata methods, the browse base params and the literal
        // "StockTransfersPrint". ISTBrowseServices is resolved once for each argument.
        builder.Register((c, _) => new PrintItemSelection(c.Resolve<ISTBrowseServices>().StockByFieldsAsObjects, c.Resolve<ISTBrowseServices>().GetStockMetadata,
            c.Resolve<Prilelia.Excelerator.Types.Browse.IBrowseExceleratorBaseParams>(), "StockTransfersPrint", null));
    }
}
