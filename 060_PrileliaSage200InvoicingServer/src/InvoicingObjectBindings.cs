/*
 * Autofac module that adds invoicing registrations on top of the common SOP order bindings for
 * InvoiceItemDTO. It registers the invoicing DAO, the invoice validators (a named
 * "FinalValidator", the order-level validator and a named batch group), the module access check, a
 * message source using the UK SOP message map, and the InvoicingServerAPI. The API is built from
 * services registered here or in the base module, and is shared once per lifetime scope with
 * interface interceptors enabled.
 */
using Autofac;
using Autofac.Extras.DynamicProxy;
using Prilelia.API.Common;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.Quotation;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Validation.SOP.Groups;
using Prilelia.Sage200.Finance.Server.Validation.SOP.Order;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Invoicing.Server.Validation;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.SOP;
using System;
using System.Collections.Generic;

namespace Prilelia.Sage200.Invoicing.Server
{
    public class InvoicingObjectBindings : SOPCommonOrderObjectBindings<InvoiceItemDTO>
    {
        protected override void Load(ContainerBuilder builder)
        {
            // Runs first, so any service registered again below under the same interface replaces
            // the base default, since Autofac resolves the last registration.
            base.Load(builder);
            // Exposing the DAO as ISOPDAOBase as well means shared SOP code receives this
            // invoicing DAO.
            builder.Register((c, p) => new InvoicingSDAO(c.Resolve<IDAOServiceAggregate>(), c.Resolve<IStockSDAO>(), c.Resolve<INominalAccountSDAO>(), c.Resolve<IItemByExternalId<SOPOrder>>())).As<IInvoicingSDAO, ISOPDAOBase>();
            builder.RegisterType<InvoiceConfirmationValidator>().Named<IDTOValidator>("FinalValidator");
            builder.Register((c, p) => (IInvoicingModuleAccessCheck)new InvoicingModuleAccessCheck(c.Resolve<IAuthorisationCheck>())).As<IModuleAccessCheck>().As<IInvoicingModuleAccessCheck>();


            // TypedParameter matches by type, so the constructor's bool parameter always receives
            // false.
            builder.RegisterType<InvoiceValidator>().As<ISalesOrderValidatorBase>().WithParameter(new TypedParameter(typeof(bool), false));
            builder.RegisterType<OPDetailLineMappingValidator<Finance.Server.Types.SalesOrder.Detail.SalesOrderItemDTO>>();

            builder.RegisterType<MessageSource>().As<IMessageSource>().WithProperty("Resources", new List<Type> { typeof(SOPmessageMapUK) });

            // The group lists ISalesOrderValidatorBase, which resolves to the InvoiceValidator
            // registered above.
            builder.Register((c, p) =>
                S200ObjectBindings.CreateValidatorGroup(
                    new List<object> { typeof(ISalesOrderValidatorBase)
                }, c)
            ).Named<IDTOValidatorGroup>("BatchValidatorGroup");

            // The printing service is resolved optionally and may be null. One instance per
            // lifetime scope serves all four interfaces, and interceptors apply only to calls made
            // through those interfaces.
            builder.Register((c, p) => (IInvoicingAPI)new InvoicingServerAPI(
                    c.Resolve<IAPIServiceAggregate>(),
                    c.Resolve<SOPDeleteLineValidator>(),
                    c.Resolve<IInvoicingSDAO>(),
                    c.Resolve<IOpportunityHelper>(),
                    c.Resolve<SalesOrderValidatorGroupBase>(),
                    c.Resolve<TraceableWarningValidator>(), c.Resolve<IStockSDAO>(),
                    c.Resolve<ITaxCodesAndTypesSDAO>(),
                    c.ResolveOptional<Prilelia.Sage200.Types.IPrintingService>())).As<Prilelia.Sage200.Types.Interfaces.IS200BusinessAPI, API.Types.Interfaces.IBusinessAPI>()
                .As<IInvoicingAPI, IOrderAPI>()
                .InstancePerLifetimeScope()
                .EnableInterfaceInterceptors();
        }
    }
}
