/*
 * Autofac module that wires the supplier server: the business API, its message resources, access
 * check, data access objects and three named validator groups. Those groups are combined into one
 * SupplierValidatorGroup, which the API factory resolves. The group names used at registration and
 * at that final combination must match. Each validator type is also registered on its own so it
 * can be resolved from the container passed to CreateValidatorGroup.
 */
using System;
using System.Collections.Generic;
using Autofac;
using Autofac.Extras.DynamicProxy;
using Prilelia.API.Common;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Validation;
using Prilelia.Sage200.Finance.Server.Validation.Trader;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Utility;
using Prilelia.Sage200.Supplier.Server.Validation;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Types.Interfaces;
using Sage.Accounting.TradeLedger;

namespace Prilelia.Sage200.Supplier.Server
{
    /// <summary>
    /// The supplier API, its access check, messages, DAOs and validator groups.
    /// </summary>
    public class ObjectBindings : Module
    {
        /// <summary>
        /// Registrations without a lifetime call use Autofac's default of a new instance per
        /// dependency; only the API is shared within a lifetime scope.
        /// </summary>
        protected override void Load(ContainerBuilder builder)
        {
            // ResolveOptional passes null when no printing service is registered, so reports then
            // run through Sage's reporting service.
            builder.Register((c, p) =>
                    new SupplierServerAPI(c.Resolve<IAPIServiceAggregate>(), c.Resolve<ICurrencySDAO>(), c.Resolve<INextValueProvider>(),
                        c.Resolve<ISupplierDAO>(), c.Resolve<IAnalysisCodesSDAO>(), c.Resolve<SupplierValidatorGroup>(),
                        c.ResolveOptional<IPrintingService>()))
                .As<IS200BusinessAPI>()
                .As<IBusinessAPI>()
                .As<ISupplierAPI>()
                .EnableInterfaceInterceptors()
                .As<ITraderAPI<SupplierDTO>>()
                .As<ITraderAPI>()
                .InstancePerLifetimeScope();

            // Message texts come from three resource types, set through the Resources property
            // after construction: this module's own map and the two shared finance maps.
            builder.RegisterType<MessageSource>()
                .As<IMessageSource>()
                .WithProperty("Resources", new List<Type>
                {
                    typeof(messageMapUK),
                    typeof(Finance.Server.traderMessageMapUK),
                    typeof(Finance.Server.messageMapUK)
                });

            // One registration serves both access check interfaces, so either one resolves a
            // SupplierModuleAccessCheck built on the current authorisation check.
            builder.Register((c, p) => new SupplierModuleAccessCheck(c.Resolve<IAuthorisationCheck>()))
                .As<IModuleAccessCheck>()
                .As<ITraderModuleAccessCheck>();

            // Each data access type and value provider is mapped to the interface the API and
            // validators ask for; swapping an implementation needs only its line here changed.
            builder.RegisterType<CurrencySDAO>()
                .As<ICurrencySDAO>();

            builder.RegisterType<SupplierNextValueProvider>()
                .As<INextValueProvider>();

            builder.RegisterType<SupplierByExternalId>()
                .As<IItemByExternalId<Trader>>();

            builder.RegisterType<SupplierDAO>()
                .As<ISupplierDAO>();

            builder.RegisterType<PurchaseAnalysisCodesSDAO>()
                .As<IAnalysisCodesSDAO>();

            // Required fields first; the change check comes last, after every validator that
            // copies values onto the Sage account.
            builder.Register((c, _) =>
                    S200ObjectBindings.CreateValidatorGroup(new[]
                    {
                        typeof(SupplierRequiredValidator),
                        typeof(CurrencyValidator),
                        typeof(CompanyValidator),
                        typeof(SupplierContactValidator),
                        typeof(SupplierCreditTermsValidator),
                        typeof(SupplierPaymentValidator),
                        typeof(SupplierTradingValidator),
                        typeof(BankValidator),
                        typeof(SpareDataValidator<SupplierDTO>),
                        typeof(CompanyCountryValidator),
                        typeof(CountryValidator),
                        typeof(SupplierAttachmentAndMemoValidator),
                        typeof(SupplierChangeValidator)
                    }, c))
                .Named<IDTOValidatorGroup>("SupplierRequiredGroup");
            // The metadata source is resolved once, when the validator is built, but GetMetaData
            // runs only when the validator invokes the delegate. The validator is registered as
            // its concrete type, which is the type the change group below names.
            builder.Register(ctx =>
            {
                var mds = ctx.Resolve<IMetaDataSource>();
                return new SuppliersDTOPropertyValidator(() => mds.GetMetaData());
            });
            builder.Register((c, p) =>
                    S200ObjectBindings.CreateValidatorGroup(new[]
                    {
                        typeof(SuppliersDTOPropertyValidator)
                    }, c))
                .Named<IDTOValidatorGroup>("SupplierChangeGroup");
            // The not-on-hold group holds only the segmented address check.
            builder.Register((c, p) =>
                    S200ObjectBindings.CreateValidatorGroup(new[]
                    {
                        typeof(SegmentedAddressValidator)
                    }, c))
                .Named<IDTOValidatorGroup>("SupplierNotOnHoldGroup");

            builder.RegisterType<DateTimeProvider>()
                .As<IDateTimeProvider>();
            // Registering each validator as itself makes the types listed in the groups above
            // resolvable from the container.
            builder.RegisterType<SupplierRequiredValidator>();
            builder.RegisterType<CurrencyValidator>();
            builder.RegisterType<CompanyValidator>();
            builder.RegisterType<SupplierContactValidator>();
            builder.RegisterType<SupplierCreditTermsValidator>();
            builder.RegisterType<SupplierPaymentValidator>();
            builder.RegisterType<SupplierTradingValidator>();
            builder.RegisterType<BankValidator>();
            builder.RegisterType<SpareDataValidator<SupplierDTO>>();
            builder.RegisterType<CompanyCountryValidator>();
            builder.RegisterType<CountryValidator>();
            builder.RegisterType<SupplierAttachmentAndMemoValidator>();
            builder.RegisterType<SupplierChangeValidator>();
            builder.RegisterType<SegmentedAddressValidator>();
            // The arguments go in the order change group, not-on-hold group, required group. Each
            // cast throws InvalidCastException at resolve time if a named group is not a
            // DTOValidatorGroup. The combined group is registered as its own type, which is the
            // type the API factory resolves.
            builder.Register((c, p) =>
                new SupplierValidatorGroup(
                    (DTOValidatorGroup)c.ResolveNamed<IDTOValidatorGroup>("SupplierChangeGroup"),
                    (DTOValidatorGroup)c.ResolveNamed<IDTOValidatorGroup>("SupplierNotOnHoldGroup"),
                    (DTOValidatorGroup)c.ResolveNamed<IDTOValidatorGroup>("SupplierRequiredGroup")));
        }
    }
}
