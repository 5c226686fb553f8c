using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Services.SupplierPriceList;
using Prilelia.Excelerator.Sage200.SupplierPriceList.Browse;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.SupplierPriceList
{
    /// <summary>
    /// Autofac registrations of the supplier price list module, which 035's SupplierPriceList
    /// factory loads after the shared client and server bindings.
    /// </summary>
    public class SupplierPriceListObjectBindings : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new FinanceObjectBindings());
            builder.RegisterModule(new BrowseObjectBindings());
            builder.RegisterAggregateService<IExceleratorServicesBaseParams>();
            builder.RegisterModule(new ExceleratorObjectBindings());

            // One options service per lifetime scope, so the Excelerator and the metadata source
            // share one instance.
            builder.RegisterType<SupplierPriceListOptionsService>().As<IOptionsConfigurationService>().InstancePerLifetimeScope();

            builder.RegisterType<Excelerator>().As<ExceleratorBase>()
                .Named<Excelerator>("Excelerator")
                .InstancePerLifetimeScope();

            builder.RegisterType<SupplierPriceListExceleratorService>().As<ExceleratorServicesBase>().PropertiesAutowired();

            // The Sage version is read through a delegate, so the metadata source sees the value
            // current at the time of use.
            builder.Register((ctx, _) =>
            {
                var sageApp = ctx.Resolve<Prilelia.API.Types.Interfaces.ISageApplication>();
                return new SuppliersPriceListExcelMetadataSource(ctx.Resolve<IOptionsConfigurationService>(), () => sageApp.SageVersion);
            }).As<IExcelMetaDataSource>();

            builder.RegisterType<SupplierPriceListAddBrowseObjects>().As<IAddExcelBrowseMetaData>();
            builder.RegisterAggregateService<ISupplierPriceListAddBrowseObjectsParams>();

            // The price list's supplier browse is the one the Excelerator downloads through.
            builder.Register((c, _) => new SuppliersPriceListBrowse(c.Resolve<IPLBrowseServiceParams>(), "SupplierPriceListSuppliersBrowse"))
                .As<SuppliersBrowse>();
            builder.Register((c, _) => new SupplierPriceListStockBrowse(c.Resolve<ISTBrowseServiceParams>(), "SupplierPriceListStockBrowse"));
            builder.RegisterType<PriceSource>();
            builder.RegisterType<LeadTimeUnits>();

            builder.RegisterType<SupplierPriceListItemPrint>().As<IItemPrint>();
        }
    }
}
