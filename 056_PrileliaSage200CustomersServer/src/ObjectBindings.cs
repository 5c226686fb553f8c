/*
 * Registers with Autofac the customer server API together with the data-access objects, message
 * resources, access check and validators it depends on. The API is built from services resolved in
 * the same context. One of those services is a CustomerValidatorGroup, which is assembled from
 * three named validator groups. Each named group comes from
 * S200ObjectBindings.CreateValidatorGroup, given a list of validator types and the component
 * context. The listed validator types are registered individually here by their concrete type.
 */
using System;
using System.Collections.Generic;
using Autofac;
using Autofac.Extras.DynamicProxy;
using Prilelia.API.Common;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Customers.Server.Validation;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Core;
using Prilelia.Sage200.Finance.Server.PriceBook;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Sage200.Finance.Server.Validation;
using Prilelia.Sage200.Finance.Server.Validation.Trader;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.SalesLedger;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Utility;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Types.Interfaces;
using Sage.Accounting.TradeLedger;

// ReSharper disable once CheckNamespace
namespace Prilelia.Sage200.Customers.Server
{
    public class ObjectBindings : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            // One API instance per lifetime scope, exposed under six interfaces, so resolving any
            // of them in the same scope yields the same object. ResolveOptional passes null for
            // the printing service when none is registered, while every other dependency must be
            // registered or resolution fails. EnableInterfaceInterceptors makes Autofac hand out
            // interface proxies, so interceptors attached to this type run around calls made
            // through these interfaces.
            builder.Register((c, p) =>
                    new CustomerServerAPI(c.Resolve<IAPIServiceAggregate>(), c.Resolve<IPriceBookSDAO>(),
                        c.Resolve<IDocumentLayoutsSDAO>(), c.Resolve<ICurrencySDAO>(), c.Resolve<INextValueProvider>(),
                        c.Resolve<ICustomerDAO>(), c.Resolve<IAnalysisCodesSDAO>(), c.Resolve<CustomerValidatorGroup>(),
                        c.ResolveOptional<IPrintingService>()))
                .As<IS200BusinessAPI>()
                .As<IBusinessAPI>()
                .As<ICustomerAPI>()
                .EnableInterfaceInterceptors()
                .As<ITraderAPI<CustomerDTO>>()
                .As<ITraderAPI>()
                .InstancePerLifetimeScope();

            // Built by reflection, with the Resources property injected after construction: the
            // customer message map first, then the Finance.Server trader and general message maps.
            builder.RegisterType<MessageSource>()
                .As<IMessageSource>()
                .WithProperty("Resources", new List<Type>
                {
                    typeof(messageMapUK),
                    typeof(Finance.Server.traderMessageMapUK),
                    typeof(Finance.Server.messageMapUK)
                });

            // One registration serves both access-check interfaces; with Autofac's default
            // lifetime each resolve builds a new instance around the resolved authorisation check.
            builder.Register((c, p) => new CustomerModuleAccessCheck(c.Resolve<IAuthorisationCheck>()))
                .As<IModuleAccessCheck>()
                .As<Finance.Server.ITraderModuleAccessCheck>();

            builder.RegisterType<PriceBookSDAO>()
                .As<IPriceBookSDAO>();

            builder.RegisterType<DocumentLayoutsSDAO>()
                .As<IDocumentLayoutsSDAO>();

            builder.RegisterType<CurrencySDAO>()
                .As<ICurrencySDAO>();

            // Registered only as its concrete type, so it can be resolved as TaxCodesAndTypesSDAO
            // but not through an interface.
            builder.RegisterType<TaxCodesAndTypesSDAO>();

            builder.RegisterType<CustomerNextValueProvider>()
                .As<INextValueProvider>();

            builder.RegisterType<CustomerByExternalId>()
                .As<IItemByExternalId<Trader>>();

            builder.RegisterType<CustomerDAO>()
                .As<ICustomerDAO>();

            builder.RegisterType<SalesAnalysisCodesSDAO>()
                .As<IAnalysisCodesSDAO>();

            builder.RegisterType<CustomerRequiredValidator>();
            // Validator group named "CustomerRequiredGroup"; CustomerChangeValidator sits at the
            // end of the list, matching its role of running after the other validators so it sees
            // what they changed.
            builder.Register((c, _) =>
                    S200ObjectBindings.CreateValidatorGroup(new[]
                    {
                        typeof(CustomerRequiredValidator),
                        typeof(CurrencyValidator),
                        typeof(CompanyValidator),
                        typeof(CustomerContactValidator),
                        typeof(CustomerCreditTermsValidator),
                        typeof(PaymentValidator),
                        typeof(CustomerTradingValidator),
                        typeof(DocumentsValidator),
                        typeof(SpareDataValidator<CustomerDTO>),
                        typeof(CompanyCountryValidator),
                        typeof(CountryValidator),
                        typeof(CustomerAttachmentAndMemoValidator),
                        typeof(CustomerChangeValidator)
                    }, c))
                .Named<IDTOValidatorGroup>("CustomerRequiredGroup");
            builder.RegisterType<CustomerChangeValidator>();
            // Registered as the concrete validator type. The metadata source is resolved once when
            // the validator is built, but the delegate defers GetMetaData until the validator
            // calls it.
            builder.Register(ctx =>
            {
                var mds = ctx.Resolve<IMetaDataSource>();
                return new CustomersDTOPropertyValidator(() => mds.GetMetaData());
            });
            // "CustomerChangeGroup" holds only the property validator registered just above.
            builder.Register((c, p) =>
                    S200ObjectBindings.CreateValidatorGroup(new[]
                    {
                        typeof(CustomersDTOPropertyValidator)
                    }, c))
                .Named<IDTOValidatorGroup>("CustomerChangeGroup");

            builder.RegisterType<DateTimeProvider>()
                .As<IDateTimeProvider>();
            builder.RegisterType<CustomerAttachmentAndMemoValidator>();
            builder.RegisterType<CompanyValidator>();
            builder.RegisterType<CurrencyValidator>();
            builder.RegisterType<CustomerContactValidator>();
            builder.RegisterType<CustomerCreditTermsValidator>();
            builder.RegisterType<PaymentValidator>();
            builder.RegisterType<CustomerTradingValidator>();
            builder.RegisterType<DocumentsValidator>();
            builder.RegisterType<SpareDataValidator<CustomerDTO>>();
            builder.RegisterType<SegmentedAddressValidator>();
            builder.RegisterType<CompanyCountryValidator>();
            builder.RegisterType<CountryValidator>();            
            // "CustomerNotOnHoldGroup" holds only the segmented address validator.
            builder.Register((c, p) =>
                    S200ObjectBindings.CreateValidatorGroup(new[]
                    {
                        typeof(SegmentedAddressValidator)
                    }, c))
                .Named<IDTOValidatorGroup>("CustomerNotOnHoldGroup");
            // The constructor takes the required, final and not-on-hold groups in that order. By
            // position, "CustomerChangeGroup" therefore fills RequiredValidatorGroup and
            // "CustomerRequiredGroup" fills TraderFinalValidatorGroup. Each cast throws
            // InvalidCastException if the named registration yields an IDTOValidatorGroup that is
            // not a DTOValidatorGroup.
            builder.Register((c, p) =>
                new CustomerValidatorGroup(
                    (DTOValidatorGroup)c.ResolveNamed<IDTOValidatorGroup>("CustomerChangeGroup"),
                    (DTOValidatorGroup)c.ResolveNamed<IDTOValidatorGroup>("CustomerRequiredGroup"),
                    (DTOValidatorGroup)c.ResolveNamed<IDTOValidatorGroup>("CustomerNotOnHoldGroup")));
        }
    }
}
