/*
 * Registers the supplier price list services in Autofac after the base module's registrations, so
 * a service registered here, such as IMetaDataSource, wins over an earlier registration for the
 * same interface. The API is built by hand from resolved services and exposed under three
 * interfaces. Its validators and validator groups are registered as themselves, so the groups'
 * constructors can resolve them.
 */
using System;
using System.Collections.Generic;
using Autofac;
using Autofac.Extras.DynamicProxy;
using Prilelia.API.Common;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Types.PriceList;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.SupplierPriceList.Server.Validation;
using Prilelia.Sage200.Types.Interfaces;

namespace Prilelia.Sage200.SupplierPriceList.Server
{
    /// <summary>
    /// The supplier price list module's server bindings, as 035's SupplierPriceList factory loads
    /// them: the API, its access check, messages and validator groups.
    /// </summary>
    public class StandardObjectBindings : S200ServerModule
    {
        /// <inheritdoc />
        protected override void Load(ContainerBuilder builder)
        {
            base.Load(builder);

            builder.Register((c, p) => new MetaDataSource())
                .As<IMetaDataSource>();

            // One API per lifetime scope, proxied through its interfaces so that interceptors can
            // wrap calls; each validator group resolved for it is a new instance, since those
            // registrations set no sharing.
            builder.Register(c => new SupplierPriceListServerAPI(c.Resolve<IAPIServiceAggregate>(), c.Resolve<ISupplierPriceListSDAO>(),
                    c.Resolve<ISupplierDAO>(), c.Resolve<SupplierPriceListValidatorGroup>(), c.Resolve<DeleteValidatorGroup>()))
                .As<IS200BusinessAPI>()
                .As<IBusinessAPI>()
                .As<ISupplierPriceListAPI>()
                .EnableInterfaceInterceptors()
                .InstancePerLifetimeScope();

            // The Resources property is injected with a list naming messageMapUK, whose resources
            // hold the module's messages.
            builder.RegisterType<MessageSource>()
                .As<IMessageSource>()
                .WithProperty("Resources", new List<Type> { typeof(messageMapUK) });

            builder.RegisterType<SupplierPriceListModuleAccessCheck>()
                .As<IModuleAccessCheck>();

            builder.RegisterType<PriceListSupplierValidator>();
            builder.RegisterType<PriceListStockCodeValidator>();
            builder.RegisterType<UsualOrderQuantityValidator>();
            builder.RegisterType<StockItemValidator>();
            builder.RegisterType<StockItemSupplierDeleteValidator>();
            builder.RegisterType<RequiredValidatorGroup>();
            builder.RegisterType<PriceListValidatorGroup>();
            builder.RegisterType<DeleteValidatorGroup>();
            builder.RegisterType<SupplierPriceListValidatorGroup>();
        }
    }
}
