/*
 * Autofac module that registers each browse service implementation against its interface. Each
 * service is built from data access objects resolved in its constructor and is set up for
 * interface interceptors. Load registers these services first, then adds the shared
 * S200ObjectBindings and FinanceObjectBindings modules and the browse parameter type, and finally
 * calls the base Load. The class is abstract, so a derived module is what gets registered in a
 * container.
 */
using Autofac;
using Autofac.Extras.DynamicProxy;
using Prilelia.Sage200.Finance.Server.CoreBrowse;
using Prilelia.Sage200.Finance.Server.CustomerDeliveryAddress;
using Prilelia.Sage200.Finance.Server.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.POP;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Sage200.Finance.Server
{
    public abstract class S200ServerModule : Module
    {
        public S200ServerModule()                                                       
        {
        }

        /// <summary>
        /// Because Autofac treats the last registration as the default, anything these modules
        /// register for the same interfaces overrides the registrations made earlier in Load.
        /// </summary>
        private void RegisterBaseModules(ContainerBuilder builder)
        {
            builder.RegisterModule(new Sage200.Server.S200ObjectBindings());
            builder.RegisterModule(new FinanceObjectBindings());

            builder.RegisterType<BrowseServicesParam>().As<IBrowseServicesParam>();
        }

        protected override void Load(ContainerBuilder builder)
        {
            #region CreditControl Service hook up

            // Each lambda resolves its dependencies only when the service itself is resolved, so
            // the DAO interfaces need only be registered somewhere in the container by then.
            builder.Register(c => new BrowseServicesServer(c.Resolve<IBrowseServicesParam>())).As<IBrowseServicesServer>().EnableInterfaceInterceptors();
            builder.Register(c => new NLBrowseServices(c.Resolve<INominalAccountSDAO>(), c.Resolve<INominalTransactionAnalysisSDAO>())).As<INLBrowseServices>().EnableInterfaceInterceptors();
            builder.Register(c => new SLBrowseServices(c.Resolve<ICustomerDAO>(), c.Resolve<ISalesLedgerAllocationSDAO>(), c.Resolve<ICustomerDeliveryAddressDAO>(), c.Resolve<IAnalysisCodesSDAO>())).As<ISLBrowseServices>().EnableInterfaceInterceptors();
            builder.Register(c => new SOPBrowseServices(c.Resolve<ISOPDAOBase>())).As<ISOPBrowseServices>().EnableInterfaceInterceptors();
            builder.Register(c => new POPBrowseServices(c.Resolve<IPurchaseOrderSDAO>(), c.Resolve<ISupplierPriceListSDAO>())).As<IPOPBrowseServices>().EnableInterfaceInterceptors();
            builder.Register(c => new PLBrowseServices(c.Resolve<ISupplierDAO>(), c.Resolve<IPurchaseLedgerAllocationSDAO>(), c.Resolve<IAnalysisCodesSDAO>())).As<IPLBrowseServices>().EnableInterfaceInterceptors();
            builder.Register(c => new STBrowseServices(c.Resolve<IWarehouseSDAO>(), c.Resolve<IStockSDAO>())).As<ISTBrowseServices>().EnableInterfaceInterceptors();


            #endregion

            RegisterBaseModules(builder);

            base.Load(builder);
        }
    }
}
