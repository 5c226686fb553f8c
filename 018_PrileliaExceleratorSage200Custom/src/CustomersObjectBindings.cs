/*
 * Autofac module that assembles the customer variant. It first pulls in the finance, browse and
 * generic trader bindings, then registers customer services, browses, printing and validation. One
 * local factory builds CustomersBrowse for both the download role and the account-picking role;
 * the two differ only by the isDown flag. Each browse's selection callback writes the chosen
 * customers to the sheet through CustomerExceleratorService.
 */
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types.Interfaces;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Browses.Trader;
using Prilelia.Excelerator.Sage200.Customers.Browses;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Excelerator.Sage200.Services.Customers;
using Prilelia.Excelerator.Sage200.Services.Trader;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.Printing;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Types.Interfaces;
using System;
using System.Linq;
using CustomersBrowse = Prilelia.Excelerator.Sage200.Customers.Browses.CustomersBrowse;

namespace Prilelia.Excelerator.Sage200.Customers
{
    public class CustomersObjectBindings : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new FinanceObjectBindings());
            builder.RegisterModule(new BrowseObjectBindings());
            // Aggregate services make Autofac generate an implementation of the parameter
            // interface whose members are resolved from the container. This lets a constructor
            // take one object instead of many dependencies.
            builder.RegisterAggregateService<IExceleratorServicesBaseParams>();
            builder.RegisterAggregateService<IS200MasterExceleratorServiceAggregate>();
            builder.RegisterModule(new TraderExceleratorObjectBindings<CustomerDTO>());
            builder.RegisterType<CustomerExceleratorService>().As<ExceleratorServicesBase>();
            // InstancePerLifetimeScope shares one Excelerator per scope. Registrations in this
            // method that make no lifetime call get Autofac's default of a new instance per
            // resolve.
            builder.RegisterType<Excelerator>().As<ExceleratorBase>().InstancePerLifetimeScope();
            builder.RegisterType<CustomerOptionsService>().As<IOptionsConfigurationService>();
            // The version is read through a lambda, so the metadata source gets SageVersion at the
            // moment it asks rather than when it is created.
            builder.Register<IExcelMetaDataSource>((ctx, p) =>
            {
                var sageApp = ctx.Resolve<ISageApplication>();
                return new CustomersExcelMetadataSource(ctx.Resolve<IOptionsConfigurationService>(), () => sageApp.SageVersion);
            });

            // isDown selects the role: true builds the download browse and false the account
            // picker. The flag is stored on IsDownload and is also captured by the put-to-sheet
            // callback.
            Func<bool, IComponentContext, CustomersBrowse> createCustBr = (bool isDown, IComponentContext ctx) =>
            {
                var browseServiceParams = ctx.Resolve<ISLBrowseServiceParams>();
                // The as cast yields null when the resolved business API is not an
                // IMasterAPI<CustomerDTO>. The direct cast on the next line instead throws
                // InvalidCastException when the resolved service is not a
                // CustomerExceleratorService.
                var api = ctx.Resolve<IBusinessAPI>() as IMasterAPI<CustomerDTO>;
                var customerService = (CustomerExceleratorService)ctx.Resolve<ExceleratorServicesBase>();           
                // On selection, the callback casts all selected rows to CustomerDTO and writes
                // them to the sheet starting at idx. Cast throws if any row is of another type.
                return new CustomersBrowse(browseServiceParams, api, (vm, idx) => customerService.PutTraderToSheet(vm.FullSelectedData.Cast<CustomerDTO>().ToList(), idx, isDown),
                "CustomerCustomersBrowse") { IsDownload = isDown };
            };

            // The same factory serves two roles: IMasterDownloadBrowse receives the download
            // variant, and the concrete CustomersBrowse type receives the non-download one.
            builder.Register((c, _) => createCustBr(true, c)).As<IMasterDownloadBrowse>();
            builder.Register((c, _) => createCustBr(false, c)).As<CustomersBrowse>();           

            // PropertiesAutowired fills OptionsConfigurationService. OnActivated then sets
            // CreateBrowseAccount so that each call builds a fresh non-download customer browse.
            builder.RegisterType<CustomersAddBrowseObjects>().As<IAddExcelBrowseMetaData>().PropertiesAutowired().OnActivated(e =>
            {
                // Resolving IComponentContext gives a context that stays usable after activation
                // ends, which the stored lambda needs.
                var ctx = e.Context.Resolve<IComponentContext>();
                e.Instance.CreateBrowseAccount = () => createCustBr(false, ctx);
            });

            builder.RegisterType<DiscountGroups>();
            builder.RegisterType<FinanceCharges>();
            builder.RegisterType<HeadOfficeStatuses>();
            builder.RegisterType<Browses.PriceBands>();
            builder.RegisterType<HeadOfficeAccounts>();
            builder.RegisterType<OrderValueDiscounts>();
            builder.RegisterType<StatementLayouts>();
            builder.RegisterType<SalesInvoiceLayouts>();
            // This tax code browse is restricted by the sales credit tax code filter.
            builder.Register((c, _) => new TaxCodesBrowseBase(c.Resolve<IBrowseServiceParams>(), TaxCodeFilter.SalesCreditTaxCode));
            builder.RegisterType<CreditNoteLayouts>();
            builder.RegisterAggregateService<ICustomerAddBrowseObjectsParams>();
            builder.RegisterAggregateService<IDocumentLayoutItemPrintParams>();
            builder.RegisterType<CustomerLayoutBrowse>().As<IDocumentLayoutBrowse>();

            builder.RegisterType<CustomerItemPrint>().As<IItemPrint>();
            builder.Register((c, _) =>
            {
                var legacyParams = c.Resolve<IBrowseServiceBaseParams>();
                // If the resolved legacy parameters do not implement IBrowseExceleratorBaseParams,
                // the as cast yields null and null is passed to PrintItemSelection.
                var exceleratorParasms = legacyParams as IBrowseExceleratorBaseParams;
                var browseService = c.Resolve<ISLBrowseServices>();
                return new PrintItemSelection(browseService.CustomersByFieldsAsObjects, browseService.GetCustomerMetadata, exceleratorParasms, "CustomerToPrint", null, "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/printing");
            });
            builder.Register((c, _) => new AnalysisCodesBrowse(c.Resolve<ISLBrowseServices>().GetAnalysisCodes, c.Resolve<IBrowseExceleratorBaseParams>()));
            // Requests for RangeStatusValidator are served by the generic trader validator closed
            // over CustomerDTO.
            builder.Register<RangeStatusValidator>((c, _) => new TraderRangeStatusValidator<CustomerDTO>(c.Resolve<ISpreadsheetIO>(),
                            c.Resolve<IReadonlyRangeGroupStatusCache>(), c.Resolve<IExcelMetaDataCache>()));
        }
    }
}
