/*
 * Autofac module that wires up the invoicing Excelerator. It registers the finance and supplier
 * trader modules, then the shared sales order bindings through base.Load, and then the invoicing
 * services, browses, options and print types. Aggregate services let their interface members be
 * resolved from the container. The workbook controller and the service aggregate it needs are
 * scoped per lifetime scope.
 */
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Finance;
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Browses.Order;
using Prilelia.API.Types.Interfaces;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Excelerator.Sage200.UI.Invoicing;
using Prilelia.Excelerator.Sage200.Invoicing.Browses;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Excelerator.Sage200.Services.Invoicing;
using Prilelia.Excelerator.Sage200.Browses.SOP;

namespace Prilelia.Excelerator.Sage200.Invoicing
{
    public class InvoicingObjectBindings
        : SOPCommonClientObjectBindings<InvoiceDTO, InvoiceItemDTO>
    {
        public InvoicingObjectBindings()
            : base("SalesInvoices", true)
        {
        }

        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule<FinanceObjectBindings>();
            builder.RegisterModule<TraderExceleratorObjectBindings<Prilelia.Sage200.Finance.Server.Types.PurchaseLedger.SupplierDTO>>();


            // Runs after the two modules above, so registrations made later in this method take
            // precedence in Autofac for any service that is registered more than once.
            base.Load(builder);

            builder.RegisterAggregateService<IExceleratorServicesBaseParams>();
            builder.RegisterAggregateService<ISOAddBrowseObjectsParams<InvoiceDTO, InvoiceItemDTO>>();
            builder.RegisterAggregateService<IOrderExceleratorServiceAggregate>();

            // Built by hand so that the tax code browse is limited by the sales tax rate filter.
            builder.Register(c => new TaxCodesBrowseBase(c.Resolve<IBrowseServiceParams>(), TaxCodeFilter.SalesTaxRate))
                .As<TaxCodesBrowseBase>();

            // The named registration lets the controller be resolved by the name "Excelerator";
            // the lambda registration below also supplies ExceleratorBase by building it from the
            // service aggregate and the print browse factory.
            builder.RegisterType<InvoicingExcelerator>().Named("Excelerator", typeof(InvoicingExcelerator))
                .As<ExceleratorBase>()
                .InstancePerLifetimeScope();

            builder.Register(c =>
            {
                var invSrv = c.Resolve<IOrderExceleratorServiceAggregate>();
                var invPrint = c.Resolve<InvoicingPrintBrowse.Factory>();
                return new InvoicingExcelerator(invSrv, invPrint);
            })
            .As<Excelerator.Core.ExceleratorBase>()
            .InstancePerLifetimeScope();

            // The Sage application is resolved once when the metadata source is created, but
            // SageVersion is read only when the delegate is invoked.
            builder.Register<IExcelMetaDataSource>((ctx, _) => 
            {
                var sageApp = ctx.Resolve<ISageApplication>();
                return new InvoicingExcelMetadataSource(
                    ctx.Resolve<IOptionsConfigurationService>(),
                    () => sageApp.SageVersion);
            });

            builder.RegisterType<InvoicingAddBrowseObjects>()
                   .As<IAddExcelBrowseMetaData>();

            builder.RegisterType<InvoiceDetailsBrowse>()
                .As<OrderDetailsBrowse>();

            builder.RegisterType<PaymentMethodsBrowse>();
            builder.RegisterType<Prilelia.Excelerator.Sage200.Browses.Ledger.DocumentTypesBrowse>();
            builder.RegisterType<InvoicingPrintBrowse>();
            // The invoice browse fetches rows through the API's field-based query and is exposed
            // both as IOrder and as its own type.
            builder.Register(
                c =>
                {
                    var srv = c.Resolve<IInvoicingAPI>();
                    var browseServiceParams = c.Resolve<ISOPBrowseServiceParams>();
                    return new InvoiceBrowse(
                                    args => srv.GetInvoicesByFields(args),
                                    srv,
                                    browseServiceParams);
                }
                )
            
                .As<Prilelia.Excelerator.Sage200.Types.Interfaces.IOrder>()
                .As<InvoiceBrowse>();


            builder.RegisterType<InvoicingOptionsService>()
                .As<IOptionsConfigurationService>();

            builder.RegisterType<InvoicingExceleratorService>()
                .As<ExceleratorServicesBase>();

            builder.RegisterType<InvoicingItemPrint>()
                .As<Prilelia.Excelerator.Sage200.Types.Interfaces.IItemPrint>();
        }
    }
}
