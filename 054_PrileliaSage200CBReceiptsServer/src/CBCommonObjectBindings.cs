/*
 * Registers with Autofac the services that the cash book payment and receipt modules share: an
 * aggregate service interface, a message source bound to one resource map type, and data access
 * classes for supplier price lists, tax codes, banks, currencies, project codes and items,
 * transaction analysis and nominal accounts. The payment and receipt binding modules derive from
 * this class and call its Load before adding their own registrations.
 */
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.API.Common;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.ProjectAccounting;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using System;
using System.Collections.Generic;

namespace Prilelia.Sage200.CBReceipts.Server
{
    public class CBCommonObjectBindings : S200ServerModule
    {
        protected override void Load(ContainerBuilder builder)
        {
            base.Load(builder);

            // Autofac builds an implementation of this interface whose members resolve from the
            // container, so each data access type it exposes needs a registration of its own
            // below.
            builder.RegisterAggregateService<ICBServiceAggregate>();

            builder.RegisterType<MessageSource>().As<IMessageSource>().WithProperty("Resources",
                new List<Type> {typeof(messageMapUK)});

            builder.RegisterType<SupplierPriceListSDAO>().As<ISupplierPriceListSDAO>();

            builder.RegisterType<TaxCodesAndTypesSDAO>().As<ITaxCodesAndTypesSDAO>();
            builder.RegisterType<BankSDAO>().As<IBankSDAO>();
            builder.RegisterType<CurrencySDAO>().As<ICurrencySDAO>();
            builder.RegisterType<ProjectCodeSDAO>().As<IProjectCodeSDAO>();
            builder.RegisterType<NominalTransactionAnalysisSDAO>().As<INominalTransactionAnalysisSDAO>();
            builder.RegisterType<ProjectItemSDAO>().As<IProjectItemSDAO>();
            builder.RegisterType<NominalAccountSDAO>().As<INominalAccountSDAO>();
        }
    }
}
