using Autofac;
using Autofac.Core;
using Autofac.Extras.DynamicProxy;
using Prilelia.API.Common;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Types.Stock;
using Prilelia.Sage200.Manufacturing.Server.Support;
using Prilelia.Sage200.Manufacturing.Server.Validation;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Stock.Server;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Types.Interfaces;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Prilelia.Sage200.Manufacturing.Server
{
    /// <summary>
    /// Autofac module that contains all of the module bindings
    /// </summary>
    public class ObjectBindings : S200ServerModule
    {
        /// <summary>
        /// Bind the module specific objects
        /// </summary>
        /// <param name="builder"></param>
        protected override void Load(ContainerBuilder builder)
        {
            // Base registrations go first. Later registrations of the same service take precedence
            // in Autofac, so the overrides below must come after them.
            base.Load(builder);

            //  Bind common stock objects
            var commonComponents = new RegisterCommonComponents();
            // The same commonComponents instance supplies the validators for the named group
            // below, so the registered types and the group's validators come from one source.
            commonComponents.RegisterCommonTypes(builder);
            // The Stock server bindings are registered before the manufacturing overrides, which
            // lets the IModuleAccessCheck and API registrations below replace theirs.
            builder.RegisterModule(new Prilelia.Sage200.Stock.Server.ObjectBindings());

            // Access is checked through StockModuleAccessCheck, so manufacturing calls are gated
            // by the stock module check.
            builder.Register((c, p) => new StockModuleAccessCheck(c.Resolve<IAuthorisationCheck>()))
                .As<IModuleAccessCheck>();

            // Registered as its concrete type, because the API constructor asks for
            // StockItemManufacturingSDAO itself and not an interface.
            builder.RegisterType<StockItemManufacturingSDAO>();
            
            //	Module specific objects
            builder.RegisterType<ManufacturingModuleCheck>().As<IManufacturingModuleCheck>();
            // Each validator is registered as its own type so it can be resolved with its
            // IManufacturingModuleCheck dependency.
            builder.RegisterType<MrpGeneralOptionsValidator>();
            builder.RegisterType<MrpInformationValidator>();
            builder.RegisterType<MrpReplenishmentOptionsValidator>();
            builder.RegisterType<OrderBatchQuantitiesValidator>();
            builder.RegisterType<WarehouseLocationValidator>();
            builder.RegisterType<ChangeValidator>();
            // Message keys passed to AddMessage, such as "InvalidLinkedValue", are looked up in
            // the manufacturingMessageUK resources.
            builder.RegisterType<MessageSource>().As<IMessageSource>()
                .WithProperty("Resources", new List<Type> { typeof(manufacturingMessageUK) });

            //	Override the validator group from Stock module to include new Manufacturing tab validators.
            //	The stock change check gives way to this module's ChangeValidator, after those
            //	validators, so that an edit of the manufacturing fields alone is saved.
            builder.Register(
                    (c, p) => S200ObjectBindings.CreateValidatorGroup(commonComponents.GetValidators().Where(v => !Equals(v, typeof(Stock.Server.Validation.StockChangeValidator))).Concat(new[]
                    {
                        typeof(MrpGeneralOptionsValidator), typeof(MrpInformationValidator), typeof(MrpReplenishmentOptionsValidator),
                        typeof(OrderBatchQuantitiesValidator), typeof(WarehouseLocationValidator), typeof(ChangeValidator)
                    }), c))
                .Named<DTOValidatorGroup>("StockManufacturingValidatorGroup");

            //  Bind the API
            builder.RegisterType<ManufacturingServerAPI>().As<IManufacturingAPI>().As<IS200BusinessAPI>()
                .InstancePerLifetimeScope()
                .EnableInterfaceInterceptors()
                .As<IBusinessAPI>()
                .WithParameter(new ResolvedParameter(
                        (pi, ctx) => pi.Name == "stockValidatorGroup",
                        (pi, ctx) => ctx.ResolveNamed<DTOValidatorGroup>("StockManufacturingValidatorGroup")));
        }
    }
}
