/*
 * Registers the price bands server's services with Autofac on top of the registrations made by
 * S200ServerModule. It covers the access check, the data access objects, the validators for price
 * bands and their detail lines, the two validator groups, the caches, the message source and the
 * server API. The validators are registered without an interface, so they can only be resolved by
 * their concrete type.
 */
using Autofac;
using Autofac.Extras.DynamicProxy;
using Prilelia.API.Common;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Types.PriceBands;
using Prilelia.Sage200.PriceBands.Server.Validation;
using Prilelia.Sage200.PriceBands.Server.Validation.Detail;
using Prilelia.Sage200.PriceBands.Server.Validation.PriceBand;
using Prilelia.Sage200.Server.Types.Interfaces;
using System.Collections.Generic;

namespace Prilelia.Sage200.PriceBands.Server;

public class PriceBandsObjectBindings : S200ServerModule
{
    protected override void Load(Autofac.ContainerBuilder builder)
    {
        base.Load(builder);

        // Built by a delegate, so the access check gets the container's IAuthorisationCheck each
        // time it is resolved.
        builder.Register<IModuleAccessCheck>((c, _) => new PriceBandsModuleAccessCheck(c.Resolve<IAuthorisationCheck>()));

        builder.RegisterType<PriceBandsSDAO>().As<IPriceBandsSDAO>();
        builder.RegisterType<CurrencySDAO>().As<ICurrencySDAO>();

        builder.RegisterType<PriceBandExistsValidator>();
        builder.RegisterType<PriceBandCurrencyValidator>();
        builder.RegisterType<PriceBandDatesValidator>();
        builder.RegisterType<PriceBandTypeValidator>();
        builder.RegisterType<HandleExistingLimitedValidator>();
        builder.RegisterType<PriceLimitedNotAllowedValidator>();
        builder.RegisterType<PriceBandIsActiveValidator>();
        builder.RegisterType<SetStartingPriceValidator>();

        builder.RegisterType<PriceBandDetailPermissionForPriceAmendmentValidator>();
        builder.RegisterType<PriceBandDetailCheckDuplicate>();
        builder.RegisterType<PriceBandDetailStockExistsValidator>();
        builder.RegisterType<PriceBandDetailPriceValidator>();
        builder.RegisterType<PriceBandDetailUseStandardValidator>();
        builder.RegisterType<PriceBandDetailUseStdWithPriceValidator>();

        // Calling As with the group's own type exposes each group under its concrete type, as
        // RegisterType does by default.
        builder.RegisterType<PriceBandValidatorGroup>().As<PriceBandValidatorGroup>();
        builder.RegisterType<PriceBandDetailValidatorGroup>().As<PriceBandDetailValidatorGroup>();

        // Each lifetime scope gets one instance of each cache, so everything resolved in the same
        // scope shares its contents.
        builder.RegisterType<StockItemPriceViewCache>().InstancePerLifetimeScope();
        builder.RegisterType<ExistingStockItemCache>().InstancePerLifetimeScope();

        // WithProperty sets Resources on each new MessageSource after it is built, here to a list
        // holding only messageMapUK.
        builder.RegisterType<MessageSource>()
            .As<IMessageSource>()
            .WithProperty("Resources", new List<System.Type>() { typeof(messageMapUK) });

        // One API instance per lifetime scope is exposed as both IPriceBandsAPI and IBusinessAPI.
        // EnableInterfaceInterceptors makes Autofac return an interface proxy, so calls made
        // through these interfaces can be intercepted.
        builder.RegisterType<PriceBandsServerAPI>()
            .As<IPriceBandsAPI>().As<IBusinessAPI>()
            .EnableInterfaceInterceptors()
            .InstancePerLifetimeScope();
    }
}
