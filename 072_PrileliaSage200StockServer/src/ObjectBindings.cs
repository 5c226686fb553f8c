/*
 * Autofac module that wires up the stock server. Load registers the shared components first, then
 * a message source over two UK message maps and a named validator group built from the shared
 * validators. It also registers the stock API server under three interfaces, and a module access
 * check. The server gets its validator group only through the name SingleStockValidatorGroup.
 */
namespace Prilelia.Sage200.Stock.Server {
    using System;
    using System.Collections.Generic;
    using System.Resources;
    using Autofac;
    using Autofac.Extras.DynamicProxy;
    using Prilelia.API.Common;
    using Prilelia.API.Common.Validation;
    using Prilelia.API.Types.Interfaces;
    using Prilelia.DTO.Base.Interfaces;
    using Prilelia.Sage200.Finance.Server;
    using Prilelia.Sage200.Finance.Server.NominalLedger;
    using Prilelia.Sage200.Finance.Server.PurchaseLedger;
    using Prilelia.Sage200.Finance.Server.Stock;
    using Prilelia.Sage200.Finance.Types;
    using Prilelia.Sage200.Server;
    using Prilelia.Sage200.Server.Core;
    using Prilelia.Sage200.Server.Types.Interfaces;
    using Prilelia.Sage200.Types;
    using Prilelia.Sage200.Types.Interfaces;

    public class ObjectBindings : Module {
        /// <summary>
        /// Runs at resolve time, not when the module loads, so the validators are read from
        /// commonComponents each time the named group is resolved.
        /// </summary>
        private static DTOValidatorGroup GetValidatorGroup(RegisterCommonComponents commonComponents, IComponentContext c) => S200ObjectBindings.CreateValidatorGroup(commonComponents.GetValidators(), c);

        protected override void Load(ContainerBuilder builder) {
            RegisterCommonComponents commonComponents = new RegisterCommonComponents();
            commonComponents.RegisterCommonTypes(builder);
            // The Resources property is set after construction, and the stock message map is
            // listed before the finance one.
            builder.RegisterType<MessageSource>().As<IMessageSource>().WithProperty("Resources", new List<Type>() { typeof(messageMapUK), typeof(Finance.Server.messageMapUK) });
            // No lifetime is given, so Autofac's default builds a new group on each resolve. The
            // name must match the ResolveNamed call in the server registration.
            builder.Register(c => GetValidatorGroup(commonComponents, c)).Named<DTOValidatorGroup>("SingleStockValidatorGroup");
            // One server per lifetime scope is shared by all three interfaces. ResolveOptional
            // passes null for the printing service when none is registered. Interface interceptors
            // wrap calls made through these interfaces.
            builder.Register(c => new StockAPIServer(c.Resolve<IAPIServiceAggregate>(), c.Resolve<StockServerDAO>(), c.Resolve<IStockSDAO>(), c.Resolve<ISupplierDAO>(), c.Resolve<ICategoryDAO>(), c.ResolveNamed<DTOValidatorGroup>("SingleStockValidatorGroup"), c.Resolve<ICacheManager>(), c.Resolve<INominalAccountSDAO>(), c.ResolveOptional<IPrintingService>()))
                .As<IS200BusinessAPI>()
                .As<IBusinessAPI>()
                .As<IStockAPI>()
                .InstancePerLifetimeScope()
                .EnableInterfaceInterceptors();
            // No lifetime is given, so each resolve creates a new check around the resolved
            // IAuthorisationCheck.
            builder.Register<IModuleAccessCheck>(c => new StockModuleAccessCheck(c.Resolve<IAuthorisationCheck>()))
                .As<IModuleAccessCheck>();
        }
    }
}
