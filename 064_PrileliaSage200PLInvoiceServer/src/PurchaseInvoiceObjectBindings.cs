/*
 * Registers the purchase-invoice services in an Autofac container. It pulls in the generic
 * ledger-invoice bindings for PLInvoiceDTO, then registers the purchase-specific access check,
 * validators, SDAO alias, server API and message source. As a result, resolving the generic ledger
 * and validator types yields the purchase implementations.
 */
using System;
using System.Collections.Generic;
using Autofac;
using Autofac.Core;
using Autofac.Extras.DynamicProxy;
using Prilelia.API.Common;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.PLInvoice.Server.Validation;
using Prilelia.Sage200.Finance.Server.LedgerInvoice;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.ProjectAccounting;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Validation;
using Prilelia.Sage200.Finance.Server.Validation.Ledger;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Types.Interfaces;

namespace Prilelia.Sage200.PLInvoice.Server
{
    public class PurchaseInvoiceObjectBindings : Module
    {

        protected override void Load(ContainerBuilder builder)
        {
            // The access check is built from the resolved authorisation check and exposed under
            // both the ledger-specific and general interfaces. With Autofac's default lifetime,
            // each resolution creates a new instance.
            builder.Register(
                (c, _) => new PLInvoiceModuleAccessCheck(c.Resolve<IAuthorisationCheck>()))
                .As<ILedgerModuleAccessCheck>()
                .As<IModuleAccessCheck>();

            builder.RegisterModule(new LedgerInvoiceObjectBindings<PLInvoiceDTO>());

            // The generic trading-instrument validator for PLInvoiceDTO is bound to the purchase
            // validator, which receives the concrete PLInvoiceSDAO.
            builder.Register<TradingInstrumentValidator<PLInvoiceDTO>>(
                (c, _) =>
                    new PLInvoiceValidator(
                        c.Resolve<IValidatorServiceAggregate>(),
                        c.Resolve<PLInvoiceSDAO>()));

            // ILedgerInvoiceSDAO forwards to the concrete PLInvoiceSDAO, so PLInvoiceSDAO must be
            // resolvable from the container or both this and the validator fail to resolve.
            builder.Register<ILedgerInvoiceSDAO>(
                (c, _) => c.Resolve<PLInvoiceSDAO>());

            builder.RegisterType<PLInvoiceDetailValidator>().As<TradingInstrumentDetailValidator>();
            // This registration is named, so consumers get this validator only by asking for
            // IDTOValidator keyed "FinalValidator".
            builder.RegisterType<PLInvoiceFinalValidator>().Named<IDTOValidator>("FinalValidator");
            builder.RegisterType<PLProjectAnalysisValidator>().As<ProjectAnalysisValidator>();

            // The printing service is resolved optionally, so a container without IPrintingService
            // passes null. InstancePerLifetimeScope shares one API instance per scope across all
            // the listed interfaces, and interface interceptors are enabled on this registration.
            builder.Register<IPLInvoiceAPI>(
               (c, _) =>
                   new PLInvoiceServerAPI(
                       apiServiceAggregate: c.Resolve<IAPIServiceAggregate>(),
                       projectItemSDAO: c.Resolve<IProjectItemSDAO>(),
                       tradingInstrumentGroupValidator: c.Resolve<TradingInstrumentGroupValidator<PLInvoiceDTO>>(),
                       ledgerInvoiceSDAO: c.Resolve<ILedgerInvoiceSDAO>(),
                       nominalAccountSDAO: c.Resolve<INominalAccountSDAO>(),
                       nominalTransactionAnalysisSDAO: c.Resolve<INominalTransactionAnalysisSDAO>(),
                       supplierDAO: c.Resolve<ISupplierDAO>(),
                       printingService: c.ResolveOptional<IPrintingService>())
                    )
               .As<IS200BusinessAPI>()
               .As<IBusinessAPI>()
               .EnableInterfaceInterceptors()
               .As<ILedgerInvoiceAPI<PLInvoiceDTO>>()
               .As<ILedgerAPI>()
               .As<IPLInvoiceAPI>()
               .As<ILedgerInvoiceAPI>()
              .InstancePerLifetimeScope();

            // The message source is given the ledgerMessageMapUK type as its resource list through
            // property injection.
            builder.RegisterType<MessageSource>()
              .WithProperty("Resources", new List<Type>() { typeof(ledgerMessageMapUK) })
              .As<IMessageSource>();
        }
    }
}
