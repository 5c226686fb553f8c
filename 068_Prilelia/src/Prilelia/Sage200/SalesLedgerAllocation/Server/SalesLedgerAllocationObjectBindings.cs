/*
 * Autofac module that wires the sales-ledger allocation server: access checks, data access
 * objects, validators, message resources and the server API. Validators are registered under
 * names, and the five named groups are then resolved in a fixed order into one
 * LedgerAllocationValidatorGroup for SalesBankAllocationDTO. The API is registered per lifetime
 * scope with interface interception enabled, so calls made through its interfaces pass through any
 * interceptors the container attaches.
 */
using Autofac;
using Autofac.Extras.DynamicProxy;
using Prilelia.API.Common;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.LedgerInvoice;
using Prilelia.Sage200.Finance.Server.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation;
using Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.SalesLedgerAllocation.Server.Validation;
using System.Collections.Generic;

namespace Prilelia.Sage200.SalesLedgerAllocation.Server
{
    public class SalesLedgerAllocationObjectBindings : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            // Built by a lambda so the access checks receive the IAuthorisationCheck resolved from
            // the container.
            builder.Register(c => new SalesLedgerAllocationModuleAccessChecks(c.Resolve<IAuthorisationCheck>())).As<IModuleAccessCheck>();

            builder.RegisterType<CustomerDAO>().As<ICustomerDAO>();

            // ILedgerAllocationSDAO is forwarded to the ISalesLedgerAllocationSDAO registration,
            // so resolving it fails unless that interface is also registered with the container.
            builder.Register(c => c.Resolve<ISalesLedgerAllocationSDAO>()).As<ILedgerAllocationSDAO>();

            // Registered under both the base class and the interface, so
            // SalesAllocationDetailValidator, which asks for LedgerInvoiceSDAO, receives the sales
            // invoice implementation.
            builder.RegisterType<SalesInvoiceSDAO>()
                .As<LedgerInvoiceSDAO>()
                .As<ILedgerInvoiceSDAO>();

            #region input

            // The concrete validator is registered first so that the group built on the next line
            // can resolve it by type.
            builder.RegisterType<Prilelia.Sage200.SalesLedgerAllocation.Server.Validation.SalesLedgerReceiptValidator>();
            builder.Register(c => S200ObjectBindings.CreateValidatorGroup(new List<object> { typeof(Prilelia.Sage200.SalesLedgerAllocation.Server.Validation.SalesLedgerReceiptValidator) }, c)).Named<IDTOValidatorGroup>("CashItemValidatorGroup");

            builder.RegisterType<SalesLedgerAllocationValidator>();
            builder.Register(c => S200ObjectBindings.CreateValidatorGroup(new List<object> { typeof(SalesLedgerAllocationValidator) }, c)).Named<IDTOValidatorGroup>("LedgerAllocationValidatorsGroup");

            builder.RegisterType<SalesAllocationDebitFilterValidator>();
            builder.RegisterType<SalesAllocationCreditFilterValidator>();
            builder.RegisterType<SalesEntriesReset>();
            // Lists the debit filter, the credit filter and the entries reset together under one
            // group name.
            builder.Register(c => S200ObjectBindings.CreateValidatorGroup(new List<object> { typeof(SalesAllocationDebitFilterValidator), typeof(SalesAllocationCreditFilterValidator), typeof(SalesEntriesReset) }, c)).Named<IDTOValidatorGroup>("SalesAllocationDetailFilterValidatorGroup");

            builder.RegisterType<SalesAllocationDetailValidator>();
            builder.Register(c => S200ObjectBindings.CreateValidatorGroup(new List<object> { typeof(SalesAllocationDetailValidator) }, c)).Named<IDTOValidatorGroup>("LedgerAllocationDetailsValidatorGroup");

            builder.RegisterType<SalesAllocationFinalValidator>();
            builder.Register(c => S200ObjectBindings.CreateValidatorGroup(new List<object> { typeof(SalesAllocationFinalValidator) }, c)).Named<IDTOValidatorGroup>("LedgerAllocationFinalValidatorGroup");

            // The five named groups are passed by position, so their order must match the
            // constructor's parameters: cash item, allocations, detail filter, details, final.
            builder.Register<LedgerAllocationValidatorGroup<SalesBankAllocationDTO>>((c, p) => new LedgerAllocationValidatorGroup<SalesBankAllocationDTO>
                                                                                (c.ResolveNamed<IDTOValidatorGroup>("CashItemValidatorGroup"),
                                                                                c.ResolveNamed<IDTOValidatorGroup>("LedgerAllocationValidatorsGroup"),
                                                                                c.ResolveNamed<IDTOValidatorGroup>("SalesAllocationDetailFilterValidatorGroup"),
                                                                                c.ResolveNamed<IDTOValidatorGroup>("LedgerAllocationDetailsValidatorGroup"),
                                                                                c.ResolveNamed<IDTOValidatorGroup>("LedgerAllocationFinalValidatorGroup")));
            #endregion

            builder.RegisterType<SalesAutoAllocationValidator>();
            builder.RegisterType<SalesLedgerAutoAllocationsValidatorGroup>();

            // Messages come from two resource maps, the shared ledger-allocation map and this
            // module's own, which are set through the Resources property after construction.
            builder.RegisterType<MessageSource>().As<IMessageSource>().WithProperty("Resources", new List<System.Type> { typeof(Prilelia.Sage200.Finance.Server.LedgerAllocationMessageMapUK), typeof(Prilelia.Sage200.SalesLedgerAllocation.Server.messageMapUK) });

            #region mapping

            // One API instance per lifetime scope serves IBusinessAPI and both allocation API
            // interfaces; interception applies only to calls made through those interfaces.
            builder.RegisterType<SalesLedgerAllocationServerAPI>().As<IBusinessAPI, Prilelia.Sage200.Finance.Types.SalesLedger.Allocation.ISalesLedgerAllocationAPI, Prilelia.Sage200.Finance.Types.ILedgerAllocationAPI>().EnableInterfaceInterceptors().InstancePerLifetimeScope();

            #endregion //mapping
        }
    }
}
