/*
 * Registers a set of data access objects with an Autofac container, along with the shared
 * DAOServiceAggregate that most of them take as their first constructor argument. Each
 * registration is a lambda, so dependencies are resolved only when a service is requested, not
 * when Load runs. The order of registrations therefore does not matter. Several objects are built
 * from others through the container, such as CategoryDAO from the stock and product group objects,
 * and the allocation objects from the customer and supplier DAOs. A property marker on the builder
 * keeps the whole set from being registered twice.
 */
using Autofac;
using Autofac.Events;
using Autofac.Extras.AggregateService;

using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.Core;
using Prilelia.Sage200.Finance.Server.CustomerDeliveryAddress;
using Prilelia.Sage200.Finance.Server.LedgerInvoice;
using Prilelia.Sage200.Finance.Server.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.POP;
using Prilelia.Sage200.Finance.Server.ProjectAccounting;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Validation.Order;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Types.DAO;

using Sage.Accounting.POP;
using Sage.Accounting.SOP;

namespace Prilelia.Sage200.Finance.Server
{
    public class DAOObjectBindings : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            // The key is looked up in the builder's shared Properties dictionary, so if this
            // module is loaded a second time on the same builder, every registration below is
            // skipped; without this, the services would be registered twice and would appear twice
            // when resolved as a collection.
            if (builder.Properties.ContainsKey("DAOObjectBindings"))
            {
                return;
            }

            // No lifetime is given here or on the registrations below, so Autofac's default
            // applies and each resolve constructs a new instance; the three dependencies must be
            // resolvable when that happens, not when Load runs.
            builder.Register(
                    (c, _) =>
                        new DAOServiceAggregate(
                            c.Resolve<ISageVersionProvider>(),
                            c.Resolve<IEventPublisher>(),
                            c.Resolve<ICacheManager>()
                        )
                )
                .As<IDAOServiceAggregate>();

            // Autofac.Extras.AggregateService generates a proxy that implements the interface, and
            // its members resolve their values from the container when accessed, so no
            // hand-written class is registered for it.
            builder.RegisterAggregateService<IAPIServiceAggregate>();

            // The guard above checks only that the key is present; the stored value is never read
            // here.
            builder.Properties.Add("DAOObjectBindings", "Added");

            builder.Register(
                    (c, _) =>
                        new SalesAnalysisCodesSDAO(
                            c.Resolve<IDAOServiceAggregate>()
                        )
                )
                .As<IAnalysisCodesSDAO>();
            builder.Register(
                    (c, _) =>
                        new CustomerDAO(
                            c.Resolve<IDAOServiceAggregate>(),
                            c.Resolve<IModuleAccessCheck>()
                        )
                )
                .As<ICustomerDAO>();
            builder.Register(
                    (c, _) =>
                        new SupplierDAO(
                            c.Resolve<IDAOServiceAggregate>(),
                            c.Resolve<IModuleAccessCheck>()
                        )
                )
                .As<ISupplierDAO>();
            builder.Register(
                    (c, _) =>
                        new StockSDAO(
                            c.Resolve<IDAOServiceAggregate>()
                        )
                )
                .As<IStockSDAO>();
            builder.Register(
                    (c, _) =>
                        new ProductGroupSDAO(
                            c.Resolve<IDAOServiceAggregate>()
                        )
                )
                .As<IProductGroupSDAO>();
            // Each resolve of ICategoryDAO also builds a fresh StockSDAO and ProductGroupSDAO
            // through their registrations, each with its own new DAOServiceAggregate.
            builder.Register(
                    (c, _) =>
                        new CategoryDAO(
                            c.Resolve<IDAOServiceAggregate>(),
                            c.Resolve<IStockSDAO>(),
                            c.Resolve<IProductGroupSDAO>()
                        )
                )
                .As<ICategoryDAO>();
            builder.Register(
                    (c, _) =>
                        new TaxCodesAndTypesSDAO(
                            c.Resolve<IDAOServiceAggregate>()
                        )
                )
                .As<ITaxCodesAndTypesSDAO>();
            builder.Register(
                    (c, _) =>
                        new NominalAccountSDAO(
                            c.Resolve<IDAOServiceAggregate>()
                        )
                )
                .As<INominalAccountSDAO>();
            builder.Register(
                    (c, _) =>
                        new WarehouseSDAO(
                            c.Resolve<IDAOServiceAggregate>()
                        )
                )
                .As<IWarehouseSDAO>();
            builder.Register(
                    (c, _) =>
                        new BankSDAO(
                            c.Resolve<IDAOServiceAggregate>()
                        )
                )
                .As<IBankSDAO>();
            builder.Register(
                    (c, _) =>
                        new CurrencySDAO(
                            c.Resolve<IDAOServiceAggregate>()
                        )
                )
                .As<ICurrencySDAO>();
            builder.Register(
                    (c, _) =>
                        new CountrySDAO(
                            c.Resolve<IDAOServiceAggregate>()
                        )
                )
                .As<ICountrySDAO>();
            // Resolving this walks a chain: IItemByExternalId<POPOrderReturn> gives a
            // PurchaseOrderByExternalId, which needs ISystemKeyDAO, which gives a SystemKeyDAO
            // built on its own DAOServiceAggregate.
            builder.Register(
                    (c, _) =>
                        new PurchaseOrderSDAO(
                            c.Resolve<IDAOServiceAggregate>(),
                            c.Resolve<IStockSDAO>(),
                            c.Resolve<IItemByExternalId<POPOrderReturn>>()
                        )
                )
                .As<IPurchaseOrderSDAO>();
            builder.Register(
                    (c, _) => new NominalTransactionAnalysisSDAO(
                        c.Resolve<IDAOServiceAggregate>()
                    )
                )
                .As<INominalTransactionAnalysisSDAO>();
            builder.Register(
                    (c, _) =>
                        new ProjectCodeSDAO(
                            c.Resolve<IDAOServiceAggregate>()
                        )
                )
                .As<IProjectCodeSDAO>();
            builder.Register(
                    (c, _) =>
                        new ProjectItemSDAO(
                            c.Resolve<IDAOServiceAggregate>()
                        )
                )
                .As<IProjectItemSDAO>();
            // The external-id lookups take only ISystemKeyDAO and not the aggregate; the generic
            // argument selects the order type, SOPOrder here and POPOrderReturn below.
            builder.Register(
                    (c, _) =>
                        new SalesOrderByExternalId(
                            c.Resolve<ISystemKeyDAO>()
                        )
                )
                .As<IItemByExternalId<SOPOrder>>();
            builder.Register(
                    (c, _) =>
                        new PurchaseOrderByExternalId(
                            c.Resolve<ISystemKeyDAO>()
                        )
                )
                .As<IItemByExternalId<POPOrderReturn>>();
            builder.Register(
                    (c, _) =>
                        new SystemKeyDAO(
                            c.Resolve<IDAOServiceAggregate>()
                        )
                )
                .As<ISystemKeyDAO>();
            builder.Register(
                    (c, _) => new SupplierPriceListSDAO(
                        c.Resolve<IDAOServiceAggregate>()
                    )
                )
                .As<ISupplierPriceListSDAO>();
            builder.Register(
                    (c, _) => new CustomerDeliveryAddressDAO(
                        c.Resolve<IDAOServiceAggregate>(),
                        c.Resolve<ICustomerDAO>()
                    )
                )
                .As<ICustomerDeliveryAddressDAO>();
            // This is registered under its concrete class rather than an interface, so consumers
            // get it only by asking for PLInvoiceSDAO itself; it takes ICacheManager directly, in
            // addition to the aggregate, which is also built with an ICacheManager.
            builder.Register(
                    (c, _) => new PLInvoiceSDAO(
                        c.Resolve<IDAOServiceAggregate>(),
                        c.Resolve<ISupplierDAO>(),
                        c.Resolve<ICacheManager>()
                    )
                )
                .As<PLInvoiceSDAO>();
            // Both allocation objects take an account DAO, the customer DAO for sales and the
            // supplier DAO for purchases, so each resolve also builds that DAO with its
            // IModuleAccessCheck.
            builder.Register(
                    (c, _) => new SalesLedgerAllocationSDAO(
                        c.Resolve<IDAOServiceAggregate>(),
                        c.Resolve<ICustomerDAO>()
                    )
                )
                .As<ISalesLedgerAllocationSDAO>();

            builder.Register(
                    (c, _) => new PurchaseLedgerAllocationSDAO(
                        c.Resolve<IDAOServiceAggregate>(),
                        c.Resolve<ISupplierDAO>()
                    )
                )
                .As<IPurchaseLedgerAllocationSDAO>();
        }
    }
}
