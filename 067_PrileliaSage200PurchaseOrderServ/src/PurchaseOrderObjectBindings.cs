/*
 * Autofac module for the purchase order service that runs the shared purchase order registrations
 * first. It then adds the module access check, the order validators and the purchase order API.
 * The API is built by a lambda from resolved services and exposed under four interfaces from one
 * registration. It is wrapped in interface proxies so interceptors apply.
 */
using Autofac;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Types.Interfaces;
using Prilelia.API.Common;
using Prilelia.API.Types.Interfaces;
using Castle.DynamicProxy;
using Autofac.Extras.DynamicProxy;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Validation.POP.Order;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.PurchaseOrder;
using Prilelia.Sage200.PurchaseOrder.Server.Validation.Order;
using Prilelia.Sage200.Finance.Server.Validation.POP.Group;
using Prilelia.Sage200.Finance.Server.POP;

namespace Prilelia.Sage200.PurchaseOrder.Server
{
    /// <summary>
    /// Registers objects for the purchase order module
    /// </summary>
    public class PurchaseOrderObjectBindings : POPCommonOrderObjectBindings
    {
        /// <summary>
        /// Override to hook in dependencies
        /// </summary>
        /// <param name="builder">Builder</param>
        protected override void Load(ContainerBuilder builder)
        {
            // Runs first, and because Autofac takes the last registration of a service as its
            // default, anything below overrides the same service from the base.
            base.Load(builder);

            // Register PurchaseOrderModuleAccessCheck with no interceptors
            builder.Register<IModuleAccessCheck>((c, _) =>
                    new PurchaseOrderModuleAccessCheck(c.Resolve<IAuthorisationCheck>()));

            //Bind purchase Order Validator
            builder.RegisterType<PurchaseOrderByExternalId>();
            builder.RegisterType<POPDeleteLineValidator>();
            // Supplies the IPurchaseOrderValidatorBase that the base module's
            // PurchaseOrderValidatorGroupBase factory resolves.
            builder.RegisterType<PurchaseOrderValidator>()
                .As<IPurchaseOrderValidatorBase>();
                        

            // Argument order must match the PurchaseOrderServerAPI constructor, and
            // ResolveOptional passes null for the printing service when none is registered. The
            // four As calls share one registration, so within a lifetime scope each of those
            // interfaces yields the same instance.
            builder.Register<IPurchaseOrderAPI>((c, _) =>
                    new PurchaseOrderServerAPI(
                        c.Resolve<IAPIServiceAggregate>(),
                        c.Resolve<ISupplierDAO>(),
                        c.Resolve<IPurchaseOrderSDAO>(),
                        c.Resolve<IStockSDAO>(),
                        c.Resolve<PurchaseOrderValidatorGroupBase>(),
                        c.Resolve<POPDeleteLineValidator>(),
                        c.Resolve<ITaxCodesAndTypesSDAO>(),
                        c.ResolveOptional<Prilelia.Sage200.Types.IPrintingService>()
                    ))
                .As<IS200BusinessAPI>()
                .As<IPurchaseOrderAPI>()
                .As<IBusinessAPI>()
                .As<IOrderAPI>()
                .EnableInterfaceInterceptors()
                .InstancePerLifetimeScope();
        }
    }
}
