/*
 * Autofac module that wires the supplier variant of the application. It pulls in the shared
 * finance, browse, core and trader modules, then registers supplier services, browses, printing,
 * metadata and validation. A local factory builds SuppliersBrowse in download or normal mode and
 * is reused by three registrations. Only Excelerator is scoped per lifetime scope; the other
 * registrations here keep Autofac's default.
 */
using System.Linq;
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Browses.Trader;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Excelerator.Sage200.Services.Suppliers;
using Prilelia.Excelerator.Sage200.Services.Trader;
using Prilelia.Excelerator.Sage200.Suppliers.Browses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.Printing;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;

namespace Prilelia.Excelerator.Sage200.Suppliers
{
    public class SuppliersObjectBindings : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new FinanceObjectBindings());
            builder.RegisterModule(new BrowseObjectBindings());
            builder.RegisterModule(new ExceleratorObjectBindings());
            builder.RegisterModule(new TraderExceleratorObjectBindings<SupplierDTO>());
            builder.RegisterType<SupplierLayoutBrowse>().As<IDocumentLayoutBrowse>();
            // The browse factory below casts the resolved ExceleratorServicesBase to
            // SupplierExceleratorService, so this registration must stay that type.
            builder.RegisterType<SupplierExceleratorService>().As<ExceleratorServicesBase>().PropertiesAutowired();
            builder.Register((c, _) =>
            {
                var p = c.Resolve<IPLBrowseServiceParams>();
                return new PrintItemSelection(p.PLBrowseServices.SuppliersByFieldsAsObjects, p.PLBrowseServices.GetSupplierMetadata, p, "SupplierPrint", null);
            });
            // The named and base-type services share one instance per lifetime scope.
            builder.RegisterType<Excelerator>().Named<Excelerator>("Excelerator").As<ExceleratorBase>().InstancePerLifetimeScope();
            builder.RegisterType<SupplierOptionsService>().As<IOptionsConfigurationService>().PropertiesAutowired();

            // The application object is resolved once, when the metadata source is built, but its
            // version is read through the lambda each time the source asks for it.
            builder.Register(((ctx, _) =>
            {
                var sageApp = ctx.Resolve<Prilelia.API.Types.Interfaces.ISageApplication>();
                return
                    new SuppliersExcelMetadataSource(
                        ctx.Resolve<IOptionsConfigurationService>(),
                        () => sageApp.SageVersion);
            })).As<IExcelMetaDataSource>();

            //Aggregate services
            builder.RegisterAggregateService<IS200MasterExceleratorServiceAggregate>();
            // Aggregate services are interfaces whose properties Autofac resolves on demand, so a
            // constructor can take one parameter object instead of many dependencies.
            builder.RegisterAggregateService<IDocumentLayoutItemPrintParams>();
            builder.RegisterAggregateService<IExceleratorServicesBaseParams>();

            builder.RegisterType<SupplierItemPrint>().As<IItemPrint>();
            // isDown sets IsDownload and is also passed to PutTraderToSheet, which writes the
            // selected suppliers from the given sheet index. The master API comes from an as cast,
            // so it is null when the IBusinessAPI is not an IMasterAPI<SupplierDTO>.
            var createSupplierBrowse = new System.Func<bool, IComponentContext, SuppliersBrowse>(
                (isDown, ctx) =>
                {
                    var browseParams = ctx.Resolve<IPLBrowseServiceParams>();
                    var masterApi = ctx.Resolve<Prilelia.API.Types.Interfaces.IBusinessAPI>() as Prilelia.Sage200.Types.Interfaces.IMasterAPI<SupplierDTO>;
                    var exceleratorService = (SupplierExceleratorService)ctx.Resolve<ExceleratorServicesBase>();

                    return new SuppliersBrowse(
                            browseParams,
                            masterApi,
                            (vm, idx) => exceleratorService.PutTraderToSheet(vm.FullSelectedData.Cast<SupplierDTO>().ToList(),
                                idx, isDown),
                            "SuppliersSuppliersBrowse")
                    { IsDownload = isDown };
                });
            builder.Register(
                (ctx, _) =>
                        createSupplierBrowse.Invoke(true, ctx))
                    .As<IMasterDownloadBrowse>();
            builder.Register(
                (ctx, _) =>
                        createSupplierBrowse.Invoke(false, ctx))
                    .As<SuppliersBrowse>();

            builder.RegisterType<SuppliersAddBrowseObjects>().As<IAddExcelBrowseMetaData>()
                .PropertiesAutowired()
                .OnActivated(e =>
                {
                    // Resolving IComponentContext yields the lifetime scope itself, so the later
                    // CreateBrowseAccount call does not depend on the short-lived activation
                    // context.
                    var ctx = e.Context.Resolve<IComponentContext>();
                    e.Instance.CreateBrowseAccount = () => createSupplierBrowse.Invoke(false, ctx);

                });

            builder.RegisterType<OrderPriorities>();
            // Registered as their own types so the ISupplierAddBrowseObjectParams aggregate can
            // hand them to SuppliersAddBrowseObjects.
            builder.RegisterType<PaymentGroups>();
            builder.RegisterType<FactorHouses>();
            // Tax codes are limited to purchase codes for suppliers.
            builder.Register((c, _) => new TaxCodesBrowseBase(c.Resolve<IBrowseServiceParams>(), TaxCodeFilter.Purchases));
            builder.RegisterAggregateService<ISupplierAddBrowseObjectParams>();
            builder.Register((c, _) =>
            {
                var p = c.Resolve<IPLBrowseServiceParams>();
                return new AnalysisCodesBrowse(p.PLBrowseServices.GetAnalysisCodes, p);
            });
            // Requests for RangeStatusValidator receive the trader validator specialised for
            // SupplierDTO.
            builder.Register<RangeStatusValidator>((c, _) =>
                new TraderRangeStatusValidator<SupplierDTO>(
                    c.Resolve<ISpreadsheetIO>(),
                    c.Resolve<IReadonlyRangeGroupStatusCache>(),
                    c.Resolve<IExcelMetaDataCache>()));
        }
    }
}
