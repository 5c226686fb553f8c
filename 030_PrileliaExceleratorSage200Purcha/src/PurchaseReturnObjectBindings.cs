/*
 * Wires the purchase return screen into Autofac. It first adds the shared purchase order bindings,
 * closed over the return header and detail DTOs and using the "PurchaseReturns" prefix. It then
 * registers return-specific browses, the excelerator and its service, options, Excel metadata,
 * add-browse objects and printing. Several browses are built by delegate so that methods of
 * IPOPBrowseServices and IPurchaseReturnsAPI can be handed in as data fetchers. The excelerator is
 * given the ReturnsPurchaseOrderBrowse registered just before it.
 */
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types.Interfaces;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Browses.Order;
using Prilelia.Excelerator.Sage200.Browses.SOP;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.PurchaseOrder.Browses;
using Prilelia.Excelerator.Sage200.PurchaseOrder.Browses.Browses;
using Prilelia.Excelerator.Sage200.Services.PurchaseOrder;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.Printing;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Excelerator.Types.Browse;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.PurchaseOrder
{
    public class PurchaseReturnObjectBindings : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(
                new POOrderObjectBindings<POReturnDTO, POReturnDetailDTO
                >("PurchaseReturns"));

            builder.RegisterModule(new FinanceObjectBindings());

            builder.Register(c => new OrderProjectCodesBrowse<POReturnDetailDTO, POReturnDTO>(c.Resolve<IBrowseServiceParams>(), "POP",
                x => x.SupplierProjectAccountingDTO));

            builder.Register(c => new OrderProjectItemsBrowse<POReturnDetailDTO>(c.Resolve<IBrowseServiceParams>(), "", "POP"));

            builder.RegisterType<SellingUnitsBrowse<POReturnDetailDTO>>();

            builder.Register(c =>
                 new ConfirmationsBrowse(c.Resolve<IPOPBrowseServices>().GetConfirmations, c.Resolve<IBrowseExceleratorBaseParams>()));

            builder.Register(c => new OrderAnalysisCodesBrowse(c.Resolve<IPOPBrowseServices>().GetAnalysisCodes, c.Resolve<IBrowseExceleratorBaseParams>()));

            // Takes the lookup of returns by document numbers as its fetcher and is exposed both
            // as IOrder and as its own type.
            builder.Register(c => new PurchaseReturnsBrowse(c.Resolve<IPOPBrowseServices>().PurchaseOrdersByFieldsAsObjects, c.Resolve<IPOPBrowseServices>().GetPurchaseOrderMetadata,
                    c.Resolve<IPurchaseReturnsAPI>().GetMainEntityByDocumentNumbers, c.Resolve<IBrowseServiceBaseParams>()))
                .As<IOrder>().As<PurchaseReturnsBrowse>();

            // Differs from the browse above only in its fetcher, which loads purchase orders as
            // returns by document number. It is registered only under its own type, and that is
            // how the excelerator below resolves it.
            builder.Register(c => new ReturnsPurchaseOrderBrowse(c.Resolve<IPOPBrowseServices>().PurchaseOrdersByFieldsAsObjects, c.Resolve<IPOPBrowseServices>().GetPurchaseOrderMetadata,
                    c.Resolve<IPurchaseReturnsAPI>().GetPurchaseOrdersAsReturnsByDocumentNumbers, c.Resolve<IBrowseServiceBaseParams>()))
                .As<ReturnsPurchaseOrderBrowse>();

            builder.RegisterType<PurchaseReturnsDocumentLayoutBrowse>();

            // One excelerator per lifetime scope, so every resolve of ExceleratorBase within a
            // scope returns the same instance.
            builder.Register<ExceleratorBase>(c => new PurchaseReturnsExcelerator(
                c.Resolve<IOrderExceleratorServiceAggregate>(),
                c.Resolve<ReturnsPurchaseOrderBrowse>())).InstancePerLifetimeScope();

            builder.RegisterType<PurchaseReturnExceleratorService>().As<ExceleratorServicesBase>();

            builder.RegisterType<PurchaseReturnsOptionsService>().As<IOptionsConfigurationService>();

            // The Sage application is resolved once, when the source is built, while the lambda
            // reads SageVersion each time the source calls it.
            builder.Register<IExcelMetaDataSource>((ctx, _) =>
            {
                var app = ctx.Resolve<ISageApplication>();
                return new PurchaseReturnExcelMetadataSource(ctx.Resolve<IOptionsConfigurationService>(), () => app.SageVersion);
            });

            // PropertiesAutowired makes Autofac also fill the instance's settable properties from
            // the container, in addition to its constructor arguments.
            builder.RegisterType<PurchaseReturnsAddBrowseObjects>().As<IAddExcelBrowseMetaData>()
                .PropertiesAutowired();

            builder.RegisterAggregateService<IPurchaseReturnAddBrowseObjectsParams>();

            // Adds IDocumentLayoutBrowse as a second way to reach the layout browse, which the
            // earlier registration also makes resolvable by its concrete type.
            builder.RegisterType<PurchaseReturnsDocumentLayoutBrowse>().As<IDocumentLayoutBrowse>();

            builder.RegisterType<PurchaseReturnsItemPrint>().As<IItemPrint>();

            // The returns to print are picked from the purchase order list, narrowed to returns.
            builder.Register(c => new PrintItemSelection(c.Resolve<IPOPBrowseServices>().PurchaseOrdersByFieldsAsObjects, c.Resolve<IPOPBrowseServices>().GetPurchaseOrderMetadata,
                c.Resolve<IBrowseExceleratorBaseParams>(), "PrintItemOptions_PurchaseReturn",
                () => new PurchaseOrderDataServiceArgs(new List<object>(), false) { PurchaseOrderTypeEnum = PurchaseOrderTypeEnum.PurchaseReturn }));

            // Callers asking for OrderDetailsBrowse get the return details browse.
            builder.RegisterType<PurchaseReturnDetailsBrowse>().As<OrderDetailsBrowse>();
        }
    }
}
