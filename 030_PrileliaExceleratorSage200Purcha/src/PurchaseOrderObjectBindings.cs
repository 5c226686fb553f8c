/*
 * Registers the purchase-order components with an Autofac container. Load first adds a shared
 * order-bindings module keyed "PurchaseOrder". It then registers browses for project codes, items,
 * units, confirmations, analysis codes, addresses and tax codes, along with the excelerator and
 * its services, the metadata source, the main order browse and the printing pieces. Several
 * registrations use factory lambdas so that explicit constructor arguments, such as the "POP"
 * order type code or delegate members of resolved services, can be passed in.
 */
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types;
using Prilelia.API.Types.Interfaces;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Browses.Order;
using Prilelia.Excelerator.Sage200.Browses.SOP;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.PurchaseOrder;
using Prilelia.Excelerator.Types.Browse;
using System.Collections.Generic;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Types;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.Printing;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Services.PurchaseOrder;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Excelerator.Sage200.PurchaseOrder.Browses;
using Prilelia.Excelerator.Sage200.PurchaseOrder.Browses.Browses;

namespace Prilelia.Excelerator.Sage200.PurchaseOrder
{
    public class PurchaseOrderObjectBindings : Module
    {

        /// <summary>
        /// Autofac calls this when the module is registered on a ContainerBuilder; it only
        /// describes how to build components, and nothing is created until something is resolved.
        /// </summary>
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new POOrderObjectBindings<PurchaseOrderDTO, PurchaseOrderDetailDTO>("PurchaseOrder"));
            
            // A factory lambda is used because the constructor needs the fixed order type code
            // "POP" and a selector picking the detail's ProjectAccountingDTO, neither of which the
            // container can supply.
            builder.Register<OrderProjectCodesBrowse<PurchaseOrderDetailDTO, PurchaseOrderDTO>>(
                    c => new OrderProjectCodesBrowse<PurchaseOrderDetailDTO, PurchaseOrderDTO>(
                        c.Resolve<IBrowseServiceParams>(),
                        orderTypeCode: "POP",
                        x=>x.ProjectAccountingDTO));

            builder
                .Register<OrderProjectItemsBrowse<PurchaseOrderDetailDTO>>(
                    c => new OrderProjectItemsBrowse<PurchaseOrderDetailDTO>(c.Resolve<IBrowseServiceParams>(), orderTypeCode: "POP"));

            // RegisterType without As exposes each of these only under its own concrete type, so
            // consumers must depend on that exact type.
            builder.RegisterType<SellingUnitsBrowse<PurchaseOrderDetailDTO>>();
            builder.RegisterType<ConfirmationsBrowse>();
            builder.RegisterType<OrderAnalysisCodesBrowse>();
            builder.RegisterType<DeliveryAddressesBrowse<PurchaseOrderDTO>>();

            // Consumers asking for the generic tax-code browse base receive the purchase-specific
            // implementation.
            builder.RegisterType<PurchaseTaxCodesBrowseGeneric<PurchaseOrderDetailDTO>>().As<TaxCodesBrowseBaseGeneric<PurchaseOrderDetailDTO>>();

            builder.RegisterType<PODocumentLayoutBrowse>().As<IDocumentLayoutBrowse>();
            // Within one lifetime scope every resolution shares a single Excelerator, while
            // separate scopes each get their own.
            builder.Register<ExceleratorBase>(c => new Excelerator(c.Resolve<IOrderExceleratorServiceAggregate>())).InstancePerLifetimeScope();
            builder.RegisterType<PurchaseOrderExceleratorService>().As<ExceleratorServicesBase>();

            builder.RegisterType<PurchaseOrdersOptionsService>().As<IOptionsConfigurationService>();

            // ISageApplication is resolved once when the metadata source is built, but SageVersion
            // is read through the closure on each invocation, so it gives the value at call time.
            builder.Register<IExcelMetaDataSource>((ctx, prams) =>
            {
                var sageApp = ctx.Resolve<ISageApplication>();
                return new POExcelMetadataSource(ctx.Resolve<IOptionsConfigurationService>(), () => sageApp.SageVersion);
            });

            // One factory backs three services, so resolving IOrder, PurchaseOrderBrowse or the
            // generic PurchaseOrderBrowse all build through it. The browse gets method groups from
            // IPOPBrowseServices and IPurchaseOrderAPI rather than the services themselves.
            builder.Register<PurchaseOrderBrowse>(ctx => new PurchaseOrderBrowse(ctx.Resolve<IPOPBrowseServices>().PurchaseOrdersByFieldsAsObjects, ctx.Resolve<IPOPBrowseServices>().GetPurchaseOrderMetadata,
                    ctx.Resolve<IPurchaseOrderAPI>().GetMainEntityByDocumentNumbers, ctx.Resolve<IBrowseServiceBaseParams>()))
                .As<IOrder>()
                .As<PurchaseOrderBrowse>()
                .As<PurchaseOrderBrowse<PurchaseOrderDTO, PurchaseOrderDetailDTO>>();
            builder.RegisterType<PurchaseOrderAddBrowseObjects>().As<IAddExcelBrowseMetaData>();
            // Autofac generates an implementation of this interface whose members resolve their
            // values from the container.
            builder.RegisterAggregateService<IPurchaseOrderAddBrowseObjectsParams<PurchaseOrderDTO, PurchaseOrderDetailDTO>>();
            builder.RegisterType<PODocumentLayoutBrowse>().As<IDocumentLayoutBrowse>();

            builder.RegisterType<PurchaseOrderItemPrint>().As<IItemPrint>();
            // The last argument is a factory, so every call yields fresh arguments: an empty
            // object list, false, and the PurchaseOrder type.
            builder.Register<PrintItemSelection>(c => new PrintItemSelection(c.Resolve<IPOPBrowseServices>().PurchaseOrdersByFieldsAsObjects, c.Resolve<IPOPBrowseServices>().GetPurchaseOrderMetadata,
                c.Resolve<IBrowseExceleratorBaseParams>(), "PurchaseOrdersToPrint",
                () => new PurchaseOrderDataServiceArgs(new List<object>(), false) { PurchaseOrderTypeEnum = PurchaseOrderTypeEnum.PurchaseOrder }));



            builder
                .RegisterType<PurchaseOrderDetailsBrowse>()
                .As<OrderDetailsBrowse>();
        }
    }
}
