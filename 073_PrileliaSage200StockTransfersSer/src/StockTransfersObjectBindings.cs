/*
 * Registers with Autofac the access check, the transfer validator group, the individual
 * validators, the DAOs, the message source and the API server for the stock transfers module.
 */
using Autofac;
using Autofac.Extras.DynamicProxy;
using Prilelia.API.Common;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.StockTransfer;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.StockTransfers.Server.Validation;
using System.Collections.Generic;

namespace Prilelia.Sage200.StockTransfers.Server
{
    public class StockTransfersObjectBindings : S200ServerModule
    {
        protected override void Load(ContainerBuilder builder)
        {
            // The base module is loaded first. With Autofac the last registration for a service
            // becomes its default, so the registrations below win over any the base made for the
            // same services.
            base.Load(builder);
            builder.RegisterType<StockTransfersModuleAccessCheck>().As<IModuleAccessCheck>();

            builder.RegisterType<StockTransferListValidatorGroup>().As<IDTOValidatorGroup>();
            // The validators are registered only as their own types, so they can be resolved by
            // concrete class but not through a shared interface.
            builder.RegisterType<StockCodeValidator>().AsSelf();
            builder.RegisterType<StockLocationValidator>().AsSelf();
            builder.RegisterType<StockCodeLocationValidator>().AsSelf();
            builder.RegisterType<TransferredToValidator>().AsSelf();
            builder.RegisterType<SageValidator>().AsSelf();
            builder.RegisterType<StockCodeTransferredToValidator>().AsSelf();
            builder.RegisterType<QuantityValidator>().AsSelf();
            builder.RegisterType<TraceableSerialQuantityValidator>().AsSelf();
            builder.RegisterType<BatchSerialValidator>().AsSelf();

            builder.RegisterType<StockTransferDAO>().As<IStockTransferDAO>();
            builder.RegisterType<WarehouseDAO>().As<IWarehouseDAO>();
            builder.RegisterType<WarehouseSDAO>().As<IWarehouseSDAO>();
            builder.RegisterType<BinDAO>().As<IBinDAO>();
            builder.RegisterType<StockItemDAO>().As<IStockItemDAO>();
            builder.RegisterType<StockSDAO>().As<IStockSDAO>();

            // The message source gets its resource types through property injection of Resources.
            builder.RegisterType<MessageSource>().As<IMessageSource>()
                .WithProperty("Resources", new List<System.Type>() {typeof(messageMapUK), typeof(messageMapUK)});

            // A single instance per lifetime scope serves both IBusinessAPI and
            // IStockTransfersAPI, so both resolve to the same object within a scope. Calls through
            // those interfaces go via an Autofac interface proxy, so any interceptors can run.
            builder.RegisterType<StockTransfersAPIServer>().As<IBusinessAPI, IStockTransfersAPI>().InstancePerLifetimeScope()
                .EnableInterfaceInterceptors();
        }
    }
}
