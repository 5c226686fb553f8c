/*
 * An Autofac module that wires the customer delivery address add-in. It first pulls in the shared
 * finance, browse and core modules. It then registers the options service, the main Excelerator,
 * the sheet service and the metadata source. After that come the four lookup lists and the print
 * components. Two aggregate services collect the constructor parameters, so classes such as
 * CustomerDeliveryAddressAddBrowseObjects and CustomerDeliveryAddressItemPrint can receive one
 * interface whose properties resolve from these registrations by type.
 */
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.CustomerDeliveryAddress.Browses;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Excelerator.Sage200.Services.CustomerDeliveryAddress;
using Prilelia.Excelerator.Sage200.Types;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Excelerator.Sage200.CustomerDeliveryAddress
{
    public class CustomerDeliveryAddressObjectBindings : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            // Shared modules are registered first, so the registrations they bring in are
            // available to the ones below.
            builder.RegisterModule(new FinanceObjectBindings());
            builder.RegisterModule(new BrowseObjectBindings());
            builder.RegisterAggregateService<IExceleratorServicesBaseParams>();
            builder.RegisterModule(new ExceleratorObjectBindings());

            // A lifetime-scope registration means every component resolved in the same scope
            // shares one options service.
            builder.RegisterType<CustomerDeliveryAddressOptionsService>().As<IOptionsConfigurationService>().InstancePerLifetimeScope();

            // The Excelerator is exposed both as ExceleratorBase and by name, and is shared within
            // a scope.
            builder.RegisterType<Excelerator>().As<ExceleratorBase>()
                                                   .Named<Excelerator>("Excelerator")
                                                   .InstancePerLifetimeScope();

            // PropertiesAutowired also fills settable public properties from the container,
            // besides constructor parameters.
            builder.RegisterType<CustomerDeliveryAddressExceleratorService>()
                                        .As<ExceleratorServicesBase>()
                                        .PropertiesAutowired();


            // The application object is resolved once per metadata source, but its SageVersion is
            // read through a delegate each time it is needed, so the source sees the current
            // value.
            builder.Register((ctx, x) =>
            {
                var sageVersion = ctx.Resolve<Prilelia.API.Types.Interfaces.ISageApplication>();

                return new DeliveryAddressesExcelMetadataSource(ctx.Resolve<IOptionsConfigurationService>(),
                    () => sageVersion.SageVersion);
            }).As<IExcelMetaDataSource>();

            builder.RegisterType<CustomerDeliveryAddressAddBrowseObjects>()
                                    .As<IAddExcelBrowseMetaData>()
                                    .PropertiesAutowired();

            // These four registrations expose each lookup list as its own concrete type, which is
            // what the parameter aggregate's properties ask for; Autofac's default lifetime builds
            // a new instance per resolve.
            builder.Register((c, p) =>
            {
                var serviceParams = c.Resolve<IBrowseServiceParams>();
                // TaxCodeFilter.All asks the tax code lookup not to narrow the codes by any
                // filter.
                return new TaxCodesBrowseBase(serviceParams, TaxCodeFilter.All);
            });

            builder.Register((c, p) =>
            {
                var serviceParams = c.Resolve<IBrowseServiceParams>();
                return new CountryBrowse(serviceParams);
            });

            builder.Register((c, p) =>
            {
                var serviceParams = c.Resolve<IBrowseServiceParams>();
                return new VATCountryCodeBrowse(serviceParams);
            });

            builder.Register((c, p) =>
            {
                var serviceParams = c.Resolve<ISLBrowseServiceParams>();
                // The customer lookup is built from the sales ledger browse service's query and
                // metadata delegates, and the final string gives this instance its own name.
                return new Prilelia.Excelerator.Sage200.Browses.CustomersBrowse(serviceParams.SLBrowseServices.CustomersByFieldsAsObjects,
                    serviceParams.SLBrowseServices.GetCustomerMetadata, serviceParams, "CustomerDeliveryAddressCustomersBrowse");
            });

            builder.RegisterType<CustomerDeliveryAddressItemPrint>().As<IItemPrint>();

			// The customer selection list for printing is built from the same customer query and
			// metadata delegates as the lookup list, under the name "CustomerPrint".
			builder.Register((c, p) =>
			{
			  var browseSpecBase = c.Resolve<Prilelia.Excelerator.Types.Browse.IBrowseExceleratorBaseParams>();
			  var browseParams = c.Resolve<ISLBrowseServiceParams>();
			  return new Prilelia.Excelerator.UI.Printing.PrintItemSelection(browseParams.SLBrowseServices.CustomersByFieldsAsObjects,
														   browseParams.SLBrowseServices.GetCustomerMetadata,
														   browseSpecBase, "CustomerPrint", null);
			});

			builder.RegisterType<CustomerDeliveryAddressDocumentLayoutBrowse>().As<IDocumentLayoutBrowse>();

			builder.RegisterAggregateService<IDocumentLayoutItemPrintParams>();
            // This aggregate feeds CustomerDeliveryAddressAddBrowseObjects its four lookup lists.
            builder.RegisterAggregateService<ICustomerDeliveryAddressAddBrowseObjectsParams>();

        }
    }
}
