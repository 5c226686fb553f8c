/*
 * Registers the sales return services in an Autofac container, on top of the shared order bindings
 * for ReturnItemDTO lines. It follows the same sequence as the quotation bindings: the base
 * registrations, then the access check, the return DAO, the return validator with its named batch
 * group, the business API and the message source. The API factory resolves the return DAO, the
 * validator group base and the helpers from the container when the API is first requested in a
 * scope.
 */
using Autofac;
using Autofac.Extras.DynamicProxy;
using Prilelia.API.Common;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.Quotation;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Validation.SOP.Groups;
using Prilelia.Sage200.Finance.Server.Validation.SOP.Order;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.SalesOrder.Server.Returns;
using Prilelia.Sage200.SalesOrder.Server.Returns.Validation;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Types.DAO;
using Prilelia.Sage200.Types.Interfaces;
using System;
using System.Collections.Generic;
using Prilelia.Sage200.Finance.Server;
using Sage.Accounting.SOP;

namespace Prilelia.Sage200.SalesOrder.Server
{
    /// <summary>
    /// Displays the objects that can be bound to during processing. Uses Autofac - Look it up!
    /// </summary>
    public class ReturnObjectBindings : SOPCommonOrderObjectBindings<ReturnItemDTO> 
    {
        protected override void Load(ContainerBuilder builder)
        {
            // Base registrations come first so that, under Autofac's last-registration default,
            // the services below replace any base registrations of the same service type.
            base.Load(builder);

            builder.Register(
                (c, _) => new ReturnModuleAccessCheck(c.Resolve<IAuthorisationCheck>()))
                .As<IModuleAccessCheck>();
            
            // This registration has no sharing setting, so each resolve of either interface builds
            // a separate DAO.
            builder.Register(
                (c, _) => new SalesOrderReturnSDAO(
                    c.Resolve<IDAOServiceAggregate>(),
                    c.Resolve<IStockSDAO>(),
                    c.Resolve<INominalAccountSDAO>(),
                    c.Resolve<IItemByExternalId<SOPOrder>>()))
                .As<ISalesOrderReturnSDAO>()
                .As<ISOPDAOBase>();
   
            // The validator is exposed only as ISalesOrderValidatorBase and not as its concrete
            // type, which is why the batch group below lists the interface. The container cannot
            // supply a bool, so the bool constructor argument is fixed to false.
            builder.RegisterType<SalesReturnValidator>()
                .As<ISalesOrderValidatorBase>()
                .WithParameter(new TypedParameter(typeof(bool), false));

            builder.RegisterType<OPDetailLineMappingValidator<ReturnItemDTO>>();
            
            // Batchvalidator and Convert
            builder.Register(
                    (c, _) => CreateValidatorGroup(
                        new Type[]
                        {
                            typeof(ISalesOrderValidatorBase),
                        },
                        c)
                )
                .Named<IDTOValidatorGroup>("BatchValidatorGroup");

            // Resolving any of the four interfaces within one lifetime scope yields the same
            // intercepted SalesReturnsServerAPI. A missing IPrintingService becomes a null
            // argument.
            builder.Register(
                     (c, _) => new SalesReturnsServerAPI(
                         c.Resolve<IAPIServiceAggregate>(),
                         c.Resolve<SOPDeleteLineValidator>(),
                         c.Resolve<ISalesOrderReturnSDAO>(),
                         c.Resolve<IOpportunityHelper>(),
                         c.Resolve<SalesOrderValidatorGroupBase>(),
                         c.Resolve<TraceableWarningValidator>(),
                         c.Resolve<IStockSDAO>(),
                         c.Resolve<ITaxCodesAndTypesSDAO>(),
                         c.ResolveOptional<IPrintingService>()))
               .As<IS200BusinessAPI>()
               .As<ISalesReturnsAPI>()
               .As<IBusinessAPI>()
               .As<IOrderAPI>()
               .EnableInterfaceInterceptors()
               // since BusinessAPI is accessed concurrently (in this BatchFunctions are called with Tasks)
               // it should better be using a new instance for every lifetime scope.
               .InstancePerLifetimeScope();


            // Each resolve builds a fresh MessageSource over the same two message map types.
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
