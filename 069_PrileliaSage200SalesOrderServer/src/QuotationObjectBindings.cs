/*
 * Registers the quotation services in an Autofac container, on top of the shared order bindings
 * for QuotationItemDTO lines. After the base registrations it adds, in order, the module access
 * check, the validators, the quotation DAO, a named batch validator group, the business API and
 * the message source. The API factory resolves the DAO, the validator group base and several
 * helpers from the container, so each must be registered here or in the base before the API is
 * first resolved in a scope.
 */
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
using Prilelia.Sage200.Finance.Server.Validation.SOP.Groups;
using Prilelia.Sage200.Finance.Server.Validation.SOP.Order;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.SalesOrder.Server.Quotation;
using Prilelia.Sage200.SalesOrder.Server.Quotation.Validation;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Types.DAO;
using Prilelia.Sage200.Types.Interfaces;
using System;
using System.Collections.Generic;
using Sage.Accounting.SOP;

namespace Prilelia.Sage200.SalesOrder.Server
{
    /// <summary>
    /// Displays the objects that can be bound to during processing. Uses Autofac - Look it up!
    /// </summary>
    public class QuotationObjectBindings : SOPCommonOrderObjectBindings<QuotationItemDTO> 
    {
        protected override void Load(ContainerBuilder builder)
        {
            // Runs the base registrations first. Autofac uses the last registration of a service
            // as its default, so the registrations below win over any the base makes for the same
            // services.
            base.Load(builder);

            builder.Register(
                (c, _) => new QuotationsModuleAccessCheck(c.Resolve<IAuthorisationCheck>()))
               .As<IModuleAccessCheck>();

            builder.RegisterType<OPDetailLineMappingValidator<QuotationItemDTO>>();
            
            // DTOValidator
            builder.RegisterType<SalesQuotationValidator>()
                .WithParameter(new TypedParameter(typeof(bool), false));
            
            // This validator is registered as its own concrete type, like SalesQuotationValidator
            // above, because the batch group lists both by concrete type. The bool constructor
            // argument of SalesQuotationValidator is fixed to false because the container cannot
            // supply a bool.
            builder.RegisterType<OpportunityValidator>();
            
            // One registration serves both DAO interfaces, but it has no sharing setting, so each
            // resolve builds a new DAO. The instance the API receives is therefore not the one an
            // ISOPDAOBase consumer receives.
            builder.Register(
                (c, _) => new SalesQuotationDAO(
                    c.Resolve<IDAOServiceAggregate>(),
                    c.Resolve<IStockSDAO>(),
                    c.Resolve<INominalAccountSDAO>(),
                    c.Resolve<IItemByExternalId<SOPOrder>>()))
                .As<ISalesQuotationDAO>()
                .As<ISOPDAOBase>();
            
            // Batchvalidator and Convert
            builder.Register(
                    (c, _) => CreateValidatorGroup(
                        new Type[]
                        {
                            typeof(SalesQuotationValidator),
                            typeof(OpportunityValidator)
                        },
                        c)
                )
                .Named<IDTOValidatorGroup>("BatchValidatorGroup");

            // All four interfaces share this registration, so within one lifetime scope they
            // resolve to the same API instance, wrapped in an interface proxy for interception.
            // ResolveOptional passes null for printing when no IPrintingService is registered.
            builder.Register(
                     (c, _) => new SalesQuotationServerAPI(
                         c.Resolve<IAPIServiceAggregate>(),
                         c.Resolve<SOPDeleteLineValidator>(),
                         c.Resolve<ISalesQuotationDAO>(),
                         c.Resolve<IOpportunityHelper>(),
                         c.Resolve<SalesOrderValidatorGroupBase>(),
                         c.Resolve<TraceableWarningValidator>(),
                         c.Resolve<IStockSDAO>(),
                         c.Resolve<ITaxCodesAndTypesSDAO>(),
                         c.ResolveOptional<IPrintingService>()))
               .As<IS200BusinessAPI>()
               .As<ISalesQuotationAPI>()
               .As<IBusinessAPI>()
               .As<IOrderAPI>()
               .EnableInterfaceInterceptors()
               // since BusinessAPI is accessed concurrently (in this BatchFunctions are called with Tasks)
               // it should better be using a new instance for every lifetime scope.
               .InstancePerLifetimeScope();

            // The factory ignores the context and builds a new MessageSource over the two message
            // map types on each resolve.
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
