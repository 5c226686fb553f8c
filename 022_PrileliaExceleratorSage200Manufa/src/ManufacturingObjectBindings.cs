/*
 * Registers with Autofac the services the manufacturing add-in resolves. It pulls in the finance
 * and stock modules, then adds stock printing, the stock Excel service, the three manufacturing
 * browses, the browse-metadata wiring and the metadata source. One shared factory builds
 * StockStockBrowse with isDown true for IMasterDownloadBrowse and false for the plain
 * StockStockBrowse service. By default Autofac lets the last registration of a service win, so
 * registrations made after the included modules take precedence for the same service.
 */
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Excelerator.Sage200.Manufacturing.Browses;
using Prilelia.Excelerator.Sage200.Services.Manufacturing;
using Prilelia.Excelerator.Sage200.Services.Stock;
using Prilelia.Excelerator.Sage200.Stock;
using Prilelia.Excelerator.Sage200.Stock.Browses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.Printing;
using System;
using System.Linq;

namespace Prilelia.Excelerator.Sage200.Manufacturing
{
    public class ManufacturingObjectBindings : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new FinanceObjectBindings());
            builder.RegisterModule(new StockObjectBindings());

            builder.RegisterAggregateService<IExceleratorServicesBaseParams>();
            builder.RegisterAggregateService<IDocumentLayoutItemPrintParams>();

            // Resolving PrintItemSelection returns the stock-specific subclass, built from the
            // browse service params.
            builder.Register<PrintItemSelection>((c, p) => new StockPrintItemSelection(c.Resolve<ISTBrowseServiceParams>()));

            // Builds a StockStockBrowse whose sheet action copies the view model's full selection
            // as StockDto items. It passes that list, the index and the isDown flag to the stock
            // Excelerator service.
            Func<bool, IComponentContext, StockStockBrowse> createStockBrowseFunc = (isDown, ctx) =>
            {
                var paramsInstance = ctx.Resolve<ISTBrowseServiceParams>();
                // The 'as' cast gives null instead of throwing when the resolved API is not a
                // StockDto master API.
                var api = ctx.Resolve<Prilelia.API.Types.Interfaces.IBusinessAPI>() as Prilelia.Sage200.Types.Interfaces.IMasterAPI<Prilelia.Sage200.Finance.Server.Types.StockDto>;
                // This is a direct cast, so resolving ExceleratorServicesBase must return a
                // StockExceleratorService; the registration below supplies one.
                var exService = (StockExceleratorService)ctx.Resolve<ExceleratorServicesBase>();
                Action<Prilelia.Excelerator.UI.ViewModels.BasicBrowseViewModel, int> putStocksToSheetFn = (vm, idx) =>
                {
                    // Cast throws InvalidCastException if any selected item is not a StockDto.
                    // ToList copies the selection before it is handed on.
                    var list = vm.FullSelectedData.Cast<Prilelia.Sage200.Finance.Server.Types.StockDto>().ToList();
                    exService.PutStockToSheet(list, idx, isDown);
                };
                return new StockStockBrowse(paramsInstance, api, putStocksToSheetFn, "StockBrowse");
            };

            builder.Register<IMasterDownloadBrowse>((c, p) => createStockBrowseFunc(true, c)).As<IMasterDownloadBrowse>();

            builder.RegisterType<StockExceleratorService>().As<ExceleratorServicesBase>().PropertiesAutowired();

            builder.RegisterType<StockLayoutBrowse>()
                .As<Prilelia.Excelerator.Types.Interfaces.IDocumentLayoutBrowse>();

            builder.RegisterAggregateService<IDocumentLayoutItemPrintParams>();
            builder.RegisterType<StockItemPrint>().As<IItemPrint>();

            builder.RegisterAggregateService<IS200MasterExceleratorServiceAggregate>();
            // One Excelerator is created per lifetime scope, and it can also be resolved by the
            // name "Excelerator".
            builder.RegisterType<Prilelia.Excelerator.Sage200.Stock.Excelerator>().Named("Excelerator", typeof(Prilelia.Excelerator.Sage200.Stock.Excelerator)).As<ExceleratorBase>().InstancePerLifetimeScope();

            builder.RegisterType<ComponentReplenishments>().PropertiesAutowired();
            builder.RegisterType<RecommendationLocations>().PropertiesAutowired();
            builder.RegisterType<ReplenishmentRules>().PropertiesAutowired();

            builder.RegisterModule(new StockBrowseObjectBindings());

            builder.RegisterAggregateService<IStockAddBrowseObjectsParams>();
            // This is registered after StockBrowseObjectBindings, so if that module also registers
            // StockStockBrowse, this factory with isDown false becomes the default.
            builder.Register<StockStockBrowse>((c, p) => createStockBrowseFunc(false, c)).As<StockStockBrowse>();

            // Exposed as IAddExcelBrowseMetaData, so anything resolving that service gets the
            // manufacturing wiring of the three extra browses.
            builder.RegisterType<ManufacturingAddBrowseObject>()
                .As<IAddExcelBrowseMetaData>()
                .PropertiesAutowired();

            // The application is resolved once for each source built, but SageVersion is read
            // through the lambda every time the source calls it, not stored up front.
            builder.Register<IExcelMetaDataSource>((ctx, p) =>
            {
                var sageApp = ctx.Resolve<Prilelia.API.Types.Interfaces.ISageApplication>();
                return new ManufacturingExcelMetaDataSource(ctx.Resolve<IOptionsConfigurationService>(), () => sageApp.SageVersion);
            });
        }
    }
}
