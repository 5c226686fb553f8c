/*
 * Autofac module that wires the purchase invoice tool into the container. It first pulls in the
 * generic ledger and finance modules, then registers the purchase invoice versions of the tool,
 * its services, browses, metadata source and printing pieces. Several factories defer reading the
 * application version until it is needed.
 */
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types.Interfaces;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Browses.Ledger;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Finance.Ledger;
using Prilelia.Excelerator.Sage200.PLInvoice.Browse;
using Prilelia.Excelerator.Sage200.Services.PLInvoice;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.Printing;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.DTO.Base;

namespace Prilelia.Excelerator.Sage200.PLInvoice
{
    /// <summary>
    /// Object bindings for Excelerator DI.
    /// </summary>
    public class PLInvoiceExceleratorObjectBindings : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            // These modules are registered first. A later registration of the same service in this
            // method becomes Autofac's default.
            builder.RegisterModule(new LedgerExceleratorObjectBindings<PLInvoiceDTO,PLInvoiceDetailDTO>(ModuleTypeEnum.PLInvoice));//inherit from the base ledger bindings
            builder.RegisterModule(new FinanceObjectBindings());//and from finance binding

            // Autofac generates the implementation, and each property resolves its component from
            // the container.
            builder.RegisterAggregateService<IPLInvoiceAddBrowseObjectsParams>();
            builder.RegisterType<PurchaseTaxCodesBrowseGeneric<PLInvoiceDetailDTO>>().As<TaxCodesBrowseBaseGeneric<PLInvoiceDetailDTO>>();

            // Registered as the add-browse-metadata service with property injection.
            builder.RegisterType<PLInvoiceAddBrowseObjects>()
                .As<IAddExcelBrowseMetaData>()
                .PropertiesAutowired()
                .OnActivated(e =>
                {
                    var ctx = e.Context.Resolve<IComponentContext>();
                    // The context is resolved once at activation, but SageVersion is read afresh
                    // on every VersionFunc call.
                    e.Instance.VersionFunc =  () => ctx.Resolve<ISageApplication>().SageVersion;
                });
            // The tool is built by hand from its two dependencies. One instance is shared within
            // each lifetime scope.
            builder.Register<ExceleratorBase>((c, _) => new Excelerator(c.Resolve<IS200ExceleratorBaseServiceAggregate>(), c.Resolve<Prilelia.Excelerator.Sage200.UI.Trader.TransactionEnquiryBrowse>())).InstancePerLifetimeScope();
            // The options service has no lifetime setting, so each resolve creates a new one.
            builder.Register((c, _) => new PLInvoiceOptionsService()).As<IOptionsConfigurationService>();
            builder.RegisterType<PLInvoiceExceleratorService>()
                .As<ExceleratorServicesBase>()
                .PropertiesAutowired();
            // The TypedParameter fills the browse's string constructor argument, its settings file
            // name. The browse parameters are resolved normally.
            builder.RegisterType<PLInvoiceSupplierBrowse>()
                .WithParameter(new TypedParameter(typeof(string), "PLInvoiceSupplier"));
            // sageApp is resolved once per metadata source, while its version is read whenever the
            // func runs.
            builder.Register((ctx, _) =>
            {
                var sageApp = ctx.Resolve<ISageApplication>();
                return new PLInvoiceExcelMetaDataSource(ctx.Resolve<IOptionsConfigurationService>(), () => sageApp.SageVersion);
            }).As<IExcelMetaDataSource>();

            builder.RegisterAggregateService<ILedgerAddBrowseObjectsParams<PLInvoiceDetailDTO>>();
            builder.RegisterType<PurchaseInvoiceLayoutBrowse>().As<IDocumentLayoutBrowse>();
            builder.RegisterType<PurchaseInvoiceItemPrint>().As<IItemPrint>();

            // The print selection reuses the supplier query and metadata with its own
            // "PLInvoicePrint" settings name and a null final argument.
            builder.Register((c, _) =>
            {
                var p = c.Resolve<IPLBrowseServiceParams>();
                return new PrintItemSelection(p.PLBrowseServices.SuppliersByFieldsAsObjects, p.PLBrowseServices.GetSupplierMetadata, p, "PLInvoicePrint", null);
            });
        }
    }
}
