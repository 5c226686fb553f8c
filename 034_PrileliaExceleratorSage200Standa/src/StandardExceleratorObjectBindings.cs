/*
 * Autofac module that wires the standard product's services. It adds the interceptor module, maps
 * implementation types to their interfaces, and registers company-aware parts that share the
 * current company name. CompanyNameProvider, unless turned off by the constructor flag, feeds
 * FileSaveProvider and the per-company cache. The interceptor instances are built from the cache
 * provider, key builder and connection provider registered here.
 */
using Autofac;
using Autofac.Builder;
using Autofac.Core;
using Prilelia.API.Types.Core;
using Prilelia.API.Types.Interfaces;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Configuration;
using Prilelia.Excelerator.Sage200.Services;
using Prilelia.Excelerator.Sage200.Standard.Core;
using Prilelia.Excelerator.Sage200.Standard.CRM;
using Prilelia.Excelerator.Sage200.Types;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI;
using Prilelia.Licence;
using Prilelia.Licence.Online;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Types.Interfaces;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Excelerator.Sage200.Standard
{
    public class StandardExceleratorObjectBindings : Module
    {
        private readonly bool _dontRegisterCompany;
        /// <summary>
        /// With true, no CompanyNameProvider is registered here. FileSaveProvider and
        /// ThisCompanyCacheProvider still resolve ICompanyNameProvider, so it has to be registered
        /// elsewhere for them to resolve.
        /// </summary>
        public StandardExceleratorObjectBindings(bool dontRegisterCompany = false)
        {
            _dontRegisterCompany = dontRegisterCompany;
        }

        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new AspectSupportModule());

            builder.RegisterType<BrowseCompany>().As<IBrowseCompany>();
            builder.RegisterType<ConnectionProvider>().As<IConnectionProvider>();
            builder.RegisterType<ExConfiguration>().As<IExConfiguration, ISpreadsheetIOConfigurationProvider>();
            builder.RegisterType<StandardFileLicenceStore>();
            builder.RegisterType<StandardLicenceCheck>().As<ILicenceCheck>();
            // One shared printing service for the container; the types registered above get a new
            // instance on each resolve.
            builder.RegisterType<PrintingService>().As<IPrintingService>().SingleInstance();

            if (!_dontRegisterCompany)
                builder.Register<CompanyNameProvider>(c =>
                {
                    var ctx = c.Resolve<IComponentContext>();
                    return new CompanyNameProvider(ctx.Resolve<IReadonlyExcelMetaDataCache>(), ctx.Resolve<ISpreadsheetIOAPI>(),
                        ctx.Resolve<IReadonlyRangeGroupStatusCache>(), ctx.Resolve<IProductState>(), ctx.Resolve<Prilelia.API.Types.Interfaces.ISageApplication>());
                }).InstancePerLifetimeScope().As<Autofac.Events.IHandleEvent<Prilelia.Excelerator.Types.Events.PreloadCompanyEvent>>().As<Prilelia.Excelerator.Types.Interfaces.ICompanyNameProvider>();

            builder.Register((c, p) =>
            {
                var compNames = c.Resolve<ICompanyNameProvider>();
                var spreadsheetApi = c.Resolve<ISpreadsheetAPI>();
                var eventPublisher = c.Resolve<Autofac.Events.IEventPublisher>();
                var productState = c.Resolve<IProductState>();
                // Method groups are passed, so the company name and the sheet export are taken
                // when FileSaveProvider calls them, not when it is built.
                return new FileSaveProvider(compNames.GetCurrentCompanyName, spreadsheetApi.ExportActiveSheet, eventPublisher, productState);
            }).As<IFileSaveProvider>();

            builder.RegisterType<CrmSettings>().AsSelf().As<Prilelia.Sage200.Server.Types.Interfaces.ICRMSettings>();
            builder.RegisterType<BrowseSettingsService>().As<IBrowseSettingsService>();
            builder.RegisterType<PluginsPath>().As<IPluginsPath>();

            // Property injection fills CompanyNameProvider, which every cache operation calls.
            builder.RegisterType<ThisCompanyCacheProvider>().As<IThisCompanyCacheProvider>().PropertiesAutowired();
            builder.RegisterType<CacheKeyBuilder>().As<ICacheKeyBuilder>();
            builder.RegisterType<object>();

            builder.Register(l =>
            {
                return new CacheResultByCompanyInterceptorCastleWindsor(l.Resolve<IThisCompanyCacheProvider>(), l.Resolve<ICacheKeyBuilder>());
            });

            builder.Register((c, p) =>
            {
                return new StandardSage200APIInterceptorCastleWindsor(c.Resolve<IConnectionProvider>());
            });
        }
    }
}
