/*
 * Autofac module wiring the sales invoice Excelerator. It pulls in the generic ledger and finance
 * bindings, then registers the invoice-specific Excelerator, services, browses, metadata source
 * and print components against the base types the shared code resolves. Several registrations read
 * the Sage version through delegates, so the version is looked up when needed rather than at
 * registration.
 */
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Browses.Ledger;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Finance.Ledger;
using Prilelia.Excelerator.Sage200.SalesInvoice.Browses;
using Prilelia.Excelerator.Sage200.Services.SalesInvoice;
using Prilelia.Excelerator.Sage200.Types;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Sage200.UI.Trader;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.UI.Printing;
using Prilelia.Sage200.Finance.Types;
using System.Linq.Expressions;

namespace Prilelia.Excelerator.Sage200.SalesInvoice
{
    public class SalesInvoiceObjectBindings : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new LedgerExceleratorObjectBindings<Prilelia.Sage200.Finance.Server.Types.SalesInvoice.SalesInvoiceDTO,
                    Prilelia.Sage200.Finance.Server.Types.SalesInvoice.SalesInvoiceDetailDTO>(
                    ModuleTypeEnum.SLInvoice));
            builder.RegisterModule(new FinanceObjectBindings());

            // One Excelerator per lifetime scope, built from the service aggregate and the
            // transaction enquiry browse.
            builder.Register<Core.ExceleratorBase>((c, _) =>
                new Excelerator(c.Resolve<IS200ExceleratorBaseServiceAggregate>(),
                    c.Resolve<TransactionEnquiryBrowse>())).InstancePerLifetimeScope();

            builder.Register<IOptionsConfigurationService>((c, _) => new SalesInvoiceOptionsService());
            builder.RegisterType<SLInvoiceExceleratorService>().As<Core.ExceleratorServicesBase>();
            // The typed string parameter fills the constructor's settings file name; the other
            // constructor argument comes from the container.
            builder.RegisterType<SlInvoiceCustomersBrowse>().As<CustomersBrowse>().WithParameter(new TypedParameter(typeof(string), "SLInvoiceCustomers"));

            // Excel metadata source
            builder.Register<IExcelMetaDataSource>((ctx, _) =>
            {
                var sageApp = ctx.Resolve<API.Types.Interfaces.ISageApplication>();
                // The Sage application is resolved once, but its version is read each time the
                // delegate runs.
                return new SLInvoiceExcelMetadataSource(ctx.Resolve<IOptionsConfigurationService>(),
                    () => sageApp.SageVersion);
            });
            // GUI Browse for Excel metadata
            builder.RegisterType<SLInvoiceAddBrowseObjects>().As<IAddExcelBrowseMetaData>().PropertiesAutowired().OnActivated(e =>
            {
                // Resolving IComponentContext gives a context that stays usable after activation,
                // unlike the activation context itself, so the version lookup can run later.
                var ctx = e.Context.Resolve<IComponentContext>();
                e.Instance.VersionFunc = () => ctx.Resolve<API.Types.Interfaces.ISageApplication>().SageVersion;
            });
            builder.RegisterType<SLInvoiceTaxCodesBrowse>().As<TaxCodesBrowseBaseGeneric<Prilelia.Sage200.Finance.Server.Types.SalesInvoice.SalesInvoiceDetailDTO>>();

            // Autofac builds an implementation of this interface whose members resolve their
            // values from the container.
            builder.RegisterAggregateService<
                ILedgerAddBrowseObjectsParams<Prilelia.Sage200.Finance.Server.Types.SalesInvoice.SalesInvoiceDetailDTO>>();

            builder.RegisterType<SalesInvoiceLayoutBrowse>().As<IDocumentLayoutBrowse>();
            builder.RegisterType<SalesInvoiceItemPrint>().As<IItemPrint>();
            builder.Register<PrintItemSelection>((c, _) =>
            {
                var p = c.Resolve<ISLBrowseServiceParams>();
                // Print selection reuses the sales ledger customer lookup and metadata, and keeps
                // its settings under "SLInvoicePrint".
                return new PrintItemSelection(p.SLBrowseServices.CustomersByFieldsAsObjects, p.SLBrowseServices.GetCustomerMetadata, p, "SLInvoicePrint", null);
            }); // for GUI
        }
    }
}
