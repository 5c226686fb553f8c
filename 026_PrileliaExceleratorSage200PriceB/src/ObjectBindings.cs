/*
 * Sets up the Autofac container for the price bands Excelerator. It loads the finance, browse and
 * shared Excelerator modules. It then maps each price band service, browse set and print helper
 * onto the interfaces or base classes that the shared code resolves.
 */
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types.Interfaces;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Excelerator.Sage200.Services.PriceBands;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Sage200.Types.PriceBands;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;

namespace Prilelia.Excelerator.Sage200.PriceBands
{
    public class ObjectBindings : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new FinanceObjectBindings());
            builder.RegisterModule(new BrowseObjectBindings());
            builder.RegisterModule(new ExceleratorObjectBindings());
            // Aggregate services are proxies whose properties are resolved from the container, so
            // a constructor taking one of these parameter interfaces gets all its members through
            // a single argument.
            builder.RegisterAggregateService<Core.IExceleratorServicesBaseParams>();
            builder.RegisterAggregateService<IPriceBandsAddBrowseObjectsParams>();
            builder.RegisterAggregateService<IDocumentLayoutItemPrintParams>();
            // One Excelerator per lifetime scope, so everything resolved inside a scope shares the
            // same instance.
            builder.RegisterType<Excelerator>().As<Core.ExceleratorBase>().InstancePerLifetimeScope();
            builder.RegisterType<PriceBandsToSheet>().As<IPriceBandsToSheet>();
            builder.Register((ctx, p) =>
            {
                var sageApp = ctx.Resolve<ISageApplication>();
                var configSvc = ctx.Resolve<IOptionsConfigurationService>();
                // The version is passed as a delegate, so the source reads it from the Sage
                // application each time it needs it rather than copying it once when the source is
                // built.
                return new PriceBandsExcelMetadataSource(configSvc, () => sageApp.SageVersion);
            }).As<IExcelMetaDataSource>();
            builder.RegisterType<PriceBandsOptionsService>().As<IOptionsConfigurationService>();
            builder.RegisterType<PriceBandsAddBrowseObjects>().As<IAddExcelBrowseMetaData>();
            builder.RegisterType<PriceBandsItemsPrint>().As<IItemPrint>();
            // Registered under both types, so callers can resolve either the base class or the
            // concrete service.
            builder.RegisterType<PriceBandsExceleratorService>().As<Core.ExceleratorServicesBase>().As<PriceBandsExceleratorService>();
            builder.RegisterType<PriceBandsLoader>();
        }
    }
}
