/*
 * Configures an Autofac container for a sales order sheet. It pulls in the general browse bindings
 * and generates the aggregate services that hand a sheet its dependencies as properties. It then
 * registers each lookup browse, bound to the header or the line type. The two constructor values
 * flow into these registrations: the prefix names the settings files of several browses, and the
 * flag sets the customer browse's inactive option. Nothing is built here, because every lambda
 * runs only when Autofac resolves that browse.
 */
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types.Interfaces;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Browses.Order;
using Prilelia.Excelerator.Sage200.Browses.SOP;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Excelerator.Sage200.Finance
{
    /// <summary>
    /// The client bindings shared by the sales order processing modules: the browse parameter
    /// sets and the lookups that ISOAddBrowseObjectsParams and IOrderExceleratorServiceAggregate
    /// name. The module registers its own document, browse, metadata and services on top.
    /// </summary>
    public class SOPCommonClientObjectBindings<THeader, TDetail> : Module
        where THeader : SalesOrderDTOBase where TDetail : SalesOrderItemDTO
    {
        private readonly string _settingsPrefix;
        private readonly bool _showInactive;

        /// <param name="settingsPrefix">Starts the browses' settings file names, e.g. "SalesInvoices".</param>
        /// <param name="showInactive">Whether the customer list offers inactive customers.</param>
        public SOPCommonClientObjectBindings(string settingsPrefix, bool showInactive)
        {
            _settingsPrefix = settingsPrefix;
            _showInactive = showInactive;
        }

        /// <summary>
        /// Autofac calls this when the module is registered. None of these registrations names a
        /// lifetime, so Autofac's default applies and each resolve builds a new instance.
        /// </summary>
        protected override void Load(ContainerBuilder builder)
        {
            // This is registered first, so for any service it also registers, the registrations
            // below win by Autofac's last-registration default.
            builder.RegisterModule(new BrowseObjectBindings());
            // Each aggregate is a generated proxy whose properties resolve their types from the
            // container when read.
            builder.RegisterAggregateService<IOrderExceleratorServiceAggregate>();
            builder.RegisterAggregateService<ISOAddBrowseObjectsParams<THeader, TDetail>>();
            builder.RegisterAggregateService<IDocumentLayoutItemPrintParams>();

            // Resolving IOrderAPI casts the business API, so an API that does not implement it
            // throws InvalidCastException at resolve time.
            builder.Register(c => (IOrderAPI)c.Resolve<IBusinessAPI>());
            // Each browse is exposed as the base generic type, so a request for the header's or
            // the line's tax code browse gets the sales variant.
            builder.Register(c => new SalesTaxCodesBrowseGeneric<THeader>(c.Resolve<IBrowseServiceParams>())).As<TaxCodesBrowseBaseGeneric<THeader>>();
            builder.Register(c => new SalesTaxCodesBrowseGeneric<TDetail>(c.Resolve<IBrowseServiceParams>())).As<TaxCodesBrowseBaseGeneric<TDetail>>();
            // With the prefix "SalesInvoices", the settings names become
            // "SalesInvoicesCostCentres" and "SalesInvoicesDepartments".
            builder.Register(c => new Browses.NL.CostCentres(c.Resolve<INLBrowseServices>(), c.Resolve<IBrowseServiceBaseParams>(), _settingsPrefix + "CostCentres"));
            builder.Register(c => new Browses.NL.Departments(c.Resolve<INLBrowseServices>(), c.Resolve<IBrowseServiceBaseParams>(), _settingsPrefix + "Departments"));
            builder.RegisterType<WarehousesBrowse<TDetail>>();
            builder.RegisterType<SellingUnitsBrowse<TDetail>>();
            builder.RegisterType<NominalAccountsBrowse<TDetail>>();
            builder.RegisterType<CountryCodes>();
            builder.RegisterType<FullFilmentsBrowse>();
            builder.RegisterType<PaymentMethodsBrowse>();
            builder.RegisterType<DeliveryAddressesBrowse<THeader>>();
            // The service's methods are handed over as delegates, so the browse calls back into
            // the service instance resolved here.
            builder.Register(c => new ConfirmationsBrowse(c.Resolve<ISOPBrowseServices>().GetConfirmations, c.Resolve<IBrowseExceleratorBaseParams>()));
            builder.Register(c => new OrderAnalysisCodesBrowse(c.Resolve<ISOPBrowseServices>().GetAnalysisCodes, c.Resolve<IBrowseExceleratorBaseParams>()));
            builder.Register(c =>
            {
                var stock = c.Resolve<ISTBrowseServices>();
                return new NewStockBrowse<TDetail>(stock.StockByFieldsAsObjects, stock.GetSOPStockMetadata,
                    c.Resolve<IBrowseExceleratorBaseParams>(), _settingsPrefix + "StockBrowse");
            });
            builder.Register(c =>
            {
                var customers = c.Resolve<ISLBrowseServices>();
                return new SOPCustomersBrowse<THeader>(customers.CustomersByFieldsAsObjects, customers.GetCustomerMetadata,
                    c.Resolve<IBrowseExceleratorBaseParams>()) { ShowInactive = _showInactive };
            });
            builder.Register(c =>
            {
                // Project codes are offered for the account on the browse's own row.
                var sheet = c.Resolve<ISpreadsheetIOAPI>();
                // The variable is declared before the browse is built so the lambda can read
                // browse.Index. The lambda runs only later, after the assignment, and takes the
                // account at whatever row the browse then points to.
                ProjectCodesBrowse<TDetail, THeader> browse = null;
                browse = new ProjectCodesBrowse<TDetail, THeader>(c.Resolve<IBrowseServiceParams>(),
                    () => sheet.GetValue<string, THeader>(browse.Index, x => x.Account));
                return browse;
            });
            builder.Register(c => new RevenueItems<TDetail>(c.Resolve<IBrowseServiceParams>(), "SOP", _settingsPrefix + "RevenueItems", x => x.ProjectAccountingDTO));
            builder.Register(c => new CostItems<TDetail>(c.Resolve<IBrowseServiceParams>(), "SOP", x => x.ProjectAccountingDTO));
            // This is exposed only as IAdditionalChargesBrowse, the type that the order
            // aggregate's AdditionalChargesBrowse property asks for.
            builder.Register(c => new AdditionalCharges<TDetail>(c.Resolve<IBrowseServiceParams>(), "SOP")).As<IAdditionalChargesBrowse>();
        }
    }
}
