/*
 * Registers the sales order services in an Autofac container, on top of the shared order bindings
 * for SalesOrderItemDTO lines. The access check is registered before the base bindings, and the
 * DAO, business API, order validators, named batch validator group and message source follow. The
 * API is also exposed as ISOPAPIBase. The batch group is built from the validator interface,
 * DefaultWarehouseValidator and the customer-order-number validator, all resolved through the
 * container.
 */
using System;
using System.Collections.Generic;
using Autofac;
using Autofac.Extras.DynamicProxy;
using Prilelia.API.Common;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.Quotation;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Server.Validation.Order;
using Prilelia.Sage200.Finance.Server.Validation.SOP.Groups;
using Prilelia.Sage200.Finance.Server.Validation.SOP.Order;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.SalesOrder;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Types.DAO;
using Prilelia.Sage200.Types.Interfaces;
using Sage.Accounting.SOP;

namespace Prilelia.Sage200.SalesOrder.Server
{
    /// <summary>
    /// Displays the objects that can be bound to during processing. Uses Autofac - Look it up!
    /// </summary>
    public class SalesOrdersObjectBindings : SOPCommonOrderObjectBindings<SalesOrderItemDTO> 
    {
        protected override void Load(ContainerBuilder builder)
        {
            // Unlike the quotation and return bindings, this registration comes before base.Load.
            // Autofac defaults to the last registration of a service, so any IModuleAccessCheck
            // the base registers would be chosen over this one.
            builder.Register(
                (c, _) => new SalesOrderModuleAccessCheck(c.Resolve<IAuthorisationCheck>()))
                   .As<IModuleAccessCheck>();

            base.Load(builder);
            
            // No sharing setting is given, so the API and any ISOPDAOBase consumer each get their
            // own DAO instance.
            builder.Register(
                (c, _) => new SalesOrdersDAO(
                    c.Resolve<IDAOServiceAggregate>(),
                    c.Resolve<IStockSDAO>(),
                    c.Resolve<INominalAccountSDAO>(),
                    c.Resolve<IItemByExternalId<SOPOrder>>()))
                .As<ISalesOrderSDAO>()
                .As<ISOPDAOBase>();            

            // All five interfaces map to one registration, so within a lifetime scope they resolve
            // to the same proxied instance. ResolveOptional hands the API null when no printing
            // service is registered.
            builder.Register(
                     (c, _) => new SalesOrderServerAPI(
                         c.Resolve<IAPIServiceAggregate>(),
                         c.Resolve<SOPDeleteLineValidator>(),
                         c.Resolve<ISalesOrderSDAO>(),
                         c.Resolve<IOpportunityHelper>(),
                         c.Resolve<SalesOrderValidatorGroupBase>(),
                         c.Resolve<TraceableWarningValidator>(),
                         c.Resolve<IStockSDAO>(),
                         c.Resolve<ITaxCodesAndTypesSDAO>(),
                         c.ResolveOptional<IPrintingService>()))
               .As<IS200BusinessAPI>()
               .As<ISalesOrderAPI>()
               .As<IBusinessAPI>()
               .As<IOrderAPI>()
               .As<ISOPAPIBase>()
               .EnableInterfaceInterceptors()
               // since BusinessAPI is accessed concurrently (in this BatchFunctions are called with Tasks)
               // it should better be using a new instance for every lifetime scope.
               .InstancePerLifetimeScope();
            

            // Exposed only through ISalesOrderValidatorBase, which is the type the batch group
            // lists. Its bool constructor argument is fixed to false because the container cannot
            // supply a bool.
            builder.RegisterType<SalesOrderValidator<SalesOrderDTO>>()
                .As<ISalesOrderValidatorBase>()
                .WithParameter(new TypedParameter(typeof(bool), false));

            // Both validators are registered as their concrete types, so they can be resolved
            // directly by class.
            builder.RegisterType<OrderIgnoreValidator>();
            builder.RegisterType<SalesOrderCustomerOrderNoExistsValidator>();

            builder.Register(
                    (c, _) => CreateValidatorGroup(
                        new Type[]
                        {
                            typeof(ISalesOrderValidatorBase),
                            typeof(DefaultWarehouseValidator),
                            typeof(SalesOrderCustomerOrderNoExistsValidator),
                        },
                        c)
                )
                .Named<IDTOValidatorGroup>("BatchValidatorGroup");

            // Each resolve creates a new MessageSource over the same two message map types.
            builder.Register(
                    (_, _) => new MessageSource(new List<Type>
                    {
                        typeof(messageMapUK),
                        typeof(SOPmessageMapUK),
                    }))
                .As<IMessageSource>();
        }
    }
}
