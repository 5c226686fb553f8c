/*
 * Registers the purchase ledger allocation services in an Autofac container: data access objects,
 * the module access check, a set of named validator groups, and the server API that uses them.
 * Each named group wraps one or more validator types through
 * S200ObjectBindings.CreateValidatorGroup. The five named groups are then resolved by name into
 * one LedgerAllocationValidatorGroup for PurchaseBankAllocationDTO. The API registration at the
 * end receives that combined group, the auto-allocation group and the bank and allocation data
 * access objects through its constructor. Group names are plain strings, so each registered name
 * must match its ResolveNamed string exactly.
 */
using System;
using Autofac;
using Autofac.Extras.DynamicProxy;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger.Allocation;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.PurchaseLedgerAllocation.Server.Validation;
using System.Collections.Generic;
using Prilelia.Sage200.PurchaseLedgerAllocation.Server.Validation.Groups;
using Prilelia.Sage200.Finance.Server.LedgerInvoice;
using Prilelia.Sage200.Finance.Types.PurchaseLedger.Allocation;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Finance.Types;
using Sage.Accounting.PurchaseLedger;

namespace Prilelia.Sage200.PurchaseLedgerAllocation.Server
{
    /// <summary>
    /// Object Bindings for Purchase Ledger Allocation
    /// </summary>
    public class ObjectBindings : S200ServerModule
    {
        /// <summary>
        /// Load Purchase Modules into a Container
        /// </summary>
        protected override void Load(ContainerBuilder builder)
        {
            // The base registrations go in first. In Autofac the last registration for a service
            // wins by default, so anything registered below overrides a base registration for the
            // same service.
            base.Load(builder);

            // A lambda is used so the access check is built with whatever IAuthorisationCheck the
            // container resolves at that point.
            builder.Register(c => new PurchaseLedgerAllocationModuleAccessChecks(c.Resolve<IAuthorisationCheck>())).As<IModuleAccessCheck>();

            builder.RegisterType<BankSDAO>().As<IBankSDAO>();
            // Forwards ILedgerAllocationSDAO to the IPurchaseLedgerAllocationSDAO registration.
            // The API constructor asks for the general interface and receives the purchase
            // implementation.
            builder.Register(c => c.Resolve<IPurchaseLedgerAllocationSDAO>()).As<ILedgerAllocationSDAO>();
            builder.RegisterType<SupplierDAO>().As<ISupplierDAO>();

            // Exposed as the concrete LedgerInvoiceSDAO as well as the interface, because
            // PurchaseAllocationDetailValidator's constructor takes the concrete base type.
            builder.RegisterType<PLInvoiceSDAO>().As<LedgerInvoiceSDAO, ILedgerInvoiceSDAO>();

            // Registered as itself so CreateValidatorGroup can resolve it by type when the detail
            // filter group is built below.
            builder.RegisterType<PurchaseEntriesReset>();
            builder.RegisterType<PurchaseEntriesReset>();

            //
            // "Cash" Validators
            //
            builder.RegisterType<PurchaseLedgerItemValidator>();
            // The lambda runs on each resolve, so every resolution of this name builds a new group
            // from the listed validator types.
            builder.Register(
                 (c, p) => S200ObjectBindings.CreateValidatorGroup(new List<object> { typeof(PurchaseLedgerItemValidator) }, c))
                 .Named<IDTOValidatorGroup>("CashItemValidatorGroup");

            //
            // "LedgerAllocation" Validators
            //
            builder.RegisterType<PurchaseLedgerAllocationValidator>();
            builder.Register(
                 (c, p) => S200ObjectBindings.CreateValidatorGroup(new List<object> { typeof(PurchaseLedgerAllocationValidator) }, c))
                 .Named<IDTOValidatorGroup>("LedgerAllocationValidatorsGroup");

            //
            // "LedgerAllocationDetail" Validators
            //
            builder.RegisterType<PurchaseAllocationDetailValidator>();
            builder.Register(
                 (c, p) => S200ObjectBindings.CreateValidatorGroup(new List<object> { typeof(PurchaseAllocationDetailValidator) }, c))
                 .Named<IDTOValidatorGroup>("LedgerAllocationDetailsValidatorGroup");

            //
            // "PurchaseAllocationFinal" Validators
            //
            builder.RegisterType<PurchaseAllocationFinalValidator>();
            builder.Register(
                 (c, p) => S200ObjectBindings.CreateValidatorGroup(new List<object> { typeof(PurchaseAllocationFinalValidator) }, c))
                 .Named<IDTOValidatorGroup>("LedgerAllocationFinalValidatorGroup");

            //
            // "PurchaseAutoAllocation" Validators
            //
            builder.RegisterType<PurchaseAutoAllocationValidator>();
            // Registered by concrete type because the API constructor takes
            // PurchaseAutoAllocationsValidatorGroup directly, not a named IDTOValidatorGroup.
            builder.RegisterType<PurchaseAutoAllocationsValidatorGroup>();

            //
            // The "Allocation Detail Filter" Validators
            //
            builder.RegisterType<PurchaseDebitFilterValidator>();
            builder.RegisterType<PurchaseCreditFilterValidator>();
            // The debit filter, the credit filter and the entries reset are put in one group, in
            // that listed order.
            builder.Register(
                 (c, p) => S200ObjectBindings.CreateValidatorGroup(new List<object> { typeof(PurchaseDebitFilterValidator), typeof(PurchaseCreditFilterValidator), typeof(PurchaseEntriesReset) }, c))
                 .Named<IDTOValidatorGroup>("PurchaseAllocationDetailFilterValidatorGroup");

            //
            // "Ledger Allocation Group" Validators
            //
            builder.Register(c => new LedgerAllocationValidatorGroup<PurchaseBankAllocationDTO>(
                c.ResolveNamed<IDTOValidatorGroup>("CashItemValidatorGroup"),
                c.ResolveNamed<IDTOValidatorGroup>("LedgerAllocationValidatorsGroup"),
                c.ResolveNamed<IDTOValidatorGroup>("PurchaseAllocationDetailFilterValidatorGroup"),
                c.ResolveNamed<IDTOValidatorGroup>("LedgerAllocationDetailsValidatorGroup"),
                c.ResolveNamed<IDTOValidatorGroup>("LedgerAllocationFinalValidatorGroup"))
                );

            // Adds the shared ledger allocation registrations after this module's own
            // registrations.
            builder.RegisterModule(new LedgerAllocationObjectBindings());

            // One API instance per lifetime scope, reachable through all three interfaces.
            // EnableInterfaceInterceptors means calls made through those interfaces pass through
            // the registration's interceptors.
            builder.RegisterType<PurchaseLedgerAllocationServerAPI>()
                .As<IBusinessAPI, ILedgerAllocationAPI, IPurchaseLedgerAllocationAPI>()
                .EnableInterfaceInterceptors()
                .InstancePerLifetimeScope();
        }
    }
}
