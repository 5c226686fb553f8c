/*
 * Sets up the Autofac container for the stock add-in. It first pulls in the browse, finance and
 * core modules, then adds aggregate parameter services. It then registers the stock browse twice
 * through one factory, the Excelerator service, metadata and options sources, and the printing and
 * range-validation pieces. The stock browse factory connects the browse selection to the
 * Excelerator service, which writes the selected stock onto the sheet.
 */
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types.Interfaces;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Browses.NL;
using Prilelia.Excelerator.Sage200.Browses.Trader;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Excelerator.Sage200.Services.Stock;
using Prilelia.Excelerator.Sage200.Stock.Browses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types;
using System;
using System.Linq;

namespace Prilelia.Excelerator.Sage200.Stock
{
    public class StockObjectBindings : Autofac.Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            // These modules are registered first, so their services are available to the stock
            // registrations that follow.
            builder.RegisterModule(new StockBrowseObjectBindings());
            builder.RegisterModule(new FinanceObjectBindings());
            builder.RegisterModule(new ExceleratorObjectBindings());

            // Each aggregate service bundles several resolvable dependencies into one constructor
            // parameter.
            builder.RegisterAggregateService<IExceleratorServicesBaseParams>();
            builder.RegisterAggregateService<IS200MasterExceleratorServiceAggregate>();
            builder.RegisterAggregateService<IStockAddBrowseObjectsParams>();
            //document layout & printers
            builder.RegisterAggregateService<IDocumentLayoutItemPrintParams>();
            //build browses
            Func<bool, IComponentContext,StockStockBrowse> createStockBrowseFunc = (bool isDown, IComponentContext ctx) =>
            {
                var bparams = ctx.Resolve<ISTBrowseServiceParams>();
                // Because this uses "as", the result is null if the resolved business API does not
                // implement the stock master interface.
                var businessAPI = ctx.Resolve<IBusinessAPI>() as Prilelia.Sage200.Types.Interfaces.IMasterAPI<StockDto>;
                // This cast relies on the registration below, which maps ExceleratorServicesBase
                // to StockExceleratorService.
                var exceleratorService = (StockExceleratorService)ctx.Resolve<ExceleratorServicesBase>();

                return new StockStockBrowse(bparams, businessAPI, (vm, idx) =>
                {
                    var data = vm.FullSelectedData;
                    // When the user confirms a selection, all the selected rows are written to the
                    // sheet at position idx, and isDown is passed through to PutStockToSheet.
                    exceleratorService.PutStockToSheet(data.Cast<StockDto>().ToList(), idx, isDown);

                }, "StockBrowse");
            };
            // Resolved as the master download browse, the factory runs with isDown set to true.
            // Resolved as StockStockBrowse itself, it runs with isDown set to false.
            builder.Register((c, _) =>
            {
                return createStockBrowseFunc(true, c);
            }).As<IMasterDownloadBrowse>();
            builder.Register((c, _) =>
            {
                return createStockBrowseFunc(false, c);
            }).As<StockStockBrowse>();
            // One Excelerator instance is shared within each lifetime scope. It can be resolved by
            // name or as ExceleratorBase.
            builder.RegisterType<Excelerator>().Named("Excelerator", typeof(Excelerator)).As<ExceleratorBase>().InstancePerLifetimeScope();
            builder.RegisterType<StockExceleratorService>()
                .PropertiesAutowired().As<ExceleratorServicesBase>();
            builder.RegisterType<StockAddBrowseObjects>()
                .PropertiesAutowired().As<IAddExcelBrowseMetaData>();
            builder.Register((ctx, _) =>
            {
                var sageApp = ctx.Resolve<ISageApplication>();
                // The Sage version is read through a lambda each time it is needed, not captured
                // when the object is built.
                return new StockExcelMetadataSource(ctx.Resolve<IOptionsConfigurationService>(), () => sageApp.SageVersion);
            }).As<IExcelMetaDataSource>();
            builder.RegisterType<StockLayoutBrowse>()
                    .As<IDocumentLayoutBrowse>();
            builder.RegisterType<StockItemPrint>()
                .As<Types.Interfaces.IItemPrint>();

            builder.Register((c, _) => new StockPrintItemSelection(c.Resolve<ISTBrowseServiceParams>()))
            .As<Prilelia.Excelerator.UI.Printing.PrintItemSelection>();
            // Supplies the stock range validator wherever the core RangeStatusValidator is
            // requested.
            builder.Register((c, _) => new StockRangeStatusValidator(c.Resolve<ISpreadsheetIO>(), c.Resolve<IReadonlyRangeGroupStatusCache>(), c.Resolve<IExcelMetaDataCache>())).As<Core.RangeStatusValidator>();
        }
    }
}
