/*
 * Autofac module that registers the browse types for one trader DTO type T and also pulls in the
 * shared ExceleratorObjectBindings module. Most browses are registered by type for constructor
 * injection. Cost centres and departments use factory lambdas instead, because their constructors
 * also need a settings file name string, which is passed as a constant.
 */
using Autofac;
using Autofac.Core;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Browses.NL;
using Prilelia.Excelerator.Sage200.Browses.SL;
using Prilelia.Excelerator.Sage200.Browses.Stocks;
using Prilelia.Excelerator.Sage200.Browses.Trader;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Prilelia.Sage200.Finance.Types.Browse;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public class TraderExceleratorObjectBindings<T> : Module where T : TraderDTO
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterType<AccountTypes>();

            builder.RegisterModule(new ExceleratorObjectBindings());

            // The lambda resolves both services from the context on each resolve and ignores any
            // parameters passed in p.
            Func<IComponentContext, IEnumerable<Parameter>, CostCentres> costCentresService = (ctx, p) => new CostCentres(ctx.Resolve<INLBrowseServices>(), ctx.Resolve<IBrowseServiceBaseParams>(), "");
            builder.Register(costCentresService);

            builder.RegisterType<CountryCodes>();
            builder.RegisterType<CreditBureaus>();
            builder.RegisterType<CreditPositions>();
            builder.RegisterType<Currencies>();

            Func<IComponentContext, IEnumerable<Parameter>, Departments<T>> departments = (ctx, p) => new Departments<T>(ctx.Resolve<INLBrowseServices>(), ctx.Resolve<IBrowseServiceBaseParams>(), "");
            builder.Register(departments);

            // Generic registrations close over T, so each trader type gets its own browse types.
            builder.RegisterType<NominalAccounts<T>>();
            builder.RegisterType<OrderPriorities>();
            builder.RegisterType<PaymentTermsBasis<T>>();
            builder.RegisterType<Roles>();
            builder.RegisterType<Salutations>();

            builder.RegisterType<CustomFieldsLoader>();
            builder.RegisterType<ActiveStatus>();
        }
    }
}
