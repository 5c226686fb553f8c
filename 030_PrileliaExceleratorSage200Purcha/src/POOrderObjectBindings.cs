/*
 * Registers in Autofac the lookups and services shared by purchase order style documents, typed by
 * a header DTO and a detail DTO. It first pulls in the finance, browse and excelerator modules. It
 * then adds aggregate services and the warehouse, nominal, tax code, delivery address, stock and
 * supplier browses, each closed over the two DTO types. The prefix given at construction names the
 * stock and supplier settings, so one module can serve several document kinds.
 */
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types.Interfaces;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Browses.NL;
using Prilelia.Excelerator.Sage200.Browses.Order;
using Prilelia.Excelerator.Sage200.Browses.SOP;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Excelerator.Sage200.PurchaseOrder.Browses;
using Prilelia.Excelerator.Sage200.Services.PurchaseOrder;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.Printing;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Excelerator.Sage200.PurchaseOrder
{
    public class POOrderObjectBindings<THeader, TDetail> : Module
        where THeader : PurchaseOrderDTOBase
        where TDetail : PurchaseOrderDetailDTO
    {
        /// <summary>
        /// Joined to fixed suffixes in Load: with "PurchaseReturns" the stock browse reads
        /// "PurchaseReturnsStockBrowseFields" and the supplier browse reads
        /// "PurchaseReturnsSuppliers".
        /// </summary>
        private readonly string _prefix;

        public POOrderObjectBindings(string prefix)
        {
            _prefix = prefix;
        }

        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new FinanceObjectBindings());
            builder.RegisterModule(new Prilelia.Excelerator.Sage200.Browses.BrowseObjectBindings());
            builder.RegisterModule(new ExceleratorObjectBindings());
            builder.RegisterAggregateService<IOrderExceleratorServiceAggregate>();
            builder.RegisterAggregateService<IExceleratorServicesBaseParams>();
            builder.RegisterAggregateService<IDocumentLayoutItemPrintParams>();

            builder.RegisterType<WarehousesBrowse<TDetail>>();
            builder.RegisterType<CountryCodes>();
            builder.RegisterType<NominalAccountsBrowse<TDetail>>();
            // Each of these two browses gets its own fixed string through a TypedParameter, which
            // Autofac passes to the constructor argument of type string.
            builder.RegisterType<Departments>().As<Departments>().WithParameter(new TypedParameter(typeof(string), "OrderDepartments"));
            builder.RegisterType<CostCentres>().As<CostCentres>().WithParameter(new TypedParameter(typeof(string), "OrderCostCentres"));
            builder.RegisterType<PurchaseTaxCodesBrowseGeneric<TDetail>>().As<TaxCodesBrowseBaseGeneric<TDetail>>();

            builder.RegisterType<DeliveryAddressesBrowse<THeader>>();
            // The named parameter fixes orderType to "POP", and callers can get this browse only
            // through IAdditionalChargesBrowse, not by its concrete type.
            builder.RegisterType<AdditionalCharges<TDetail>>().WithParameter("orderType", "POP").As<IAdditionalChargesBrowse>();
            builder.Register(c => new TaxCodesBrowseBaseGeneric<THeader>(c.Resolve<IBrowseServiceParams>(), "", TaxCodeFilter.All));

            // Built by delegate because the settings name depends on _prefix, which is read when
            // the browse is resolved.
            builder.Register(c => new POStockBrowse<TDetail>(c.Resolve<ISTBrowseServiceParams>(), _prefix + "StockBrowseFields")).As<NewStockBrowse<TDetail>>();
            builder.Register(c => new POSuppliersBrowse<THeader>(c.Resolve<IPLBrowseServiceParams>(), _prefix + "Suppliers"));
        }
    }
}
