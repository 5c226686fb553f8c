/*
 * Autofac module that wires up the sales invoice server. It registers the module access check and
 * pulls in the generic ledger invoice bindings for SalesInvoiceDTO. It then binds the
 * sales-specific data access object, API, validators and message source to the shared interfaces.
 * The API factory resolves the ILedgerInvoiceSDAO and customer services from the same container,
 * so the sales SDAO registered here is the one it receives. Two licence classes follow; each
 * returns the same pair of product codes.
 */
using Autofac;
using Autofac.Extras.DynamicProxy;
using Prilelia.API.Common;
using Prilelia.API.Common.Licence;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.LedgerInvoice;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.Types.SalesInvoice;
using Prilelia.Sage200.Finance.Server.Validation;
using Prilelia.Sage200.Finance.Server.Validation.Ledger;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.SLInvoices.Server.Validation;


namespace Prilelia.Sage200.SLInvoices.Server
{
    public class SalesInvoiceObjectBindings : Module
    {
        protected override void Load(ContainerBuilder builder)
        {

            // Built by hand so one instance serves both access check interfaces; with no lifetime
            // set, each resolution creates a new instance.
            builder.Register(
                    (c, _) => new SLInvoiceModuleAccessCheck(c.Resolve<IAuthorisationCheck>()))
                .As<ILedgerModuleAccessCheck>()
                .As<IModuleAccessCheck>();



            // Autofac makes the last registration of a service its default. The sales-specific
            // SDAO and validators registered below therefore win over any the generic module gives
            // for the same services.
            builder.RegisterModule<LedgerInvoiceObjectBindings<SalesInvoiceDTO>>();


            builder.RegisterType<SalesInvoiceSDAO>().As<ILedgerInvoiceSDAO>();



            // ResolveOptional gives null when no IPrintingService is registered, and the base API
            // then receives that null. InstancePerLifetimeScope makes every listed interface share
            // one instance within a scope. EnableInterfaceInterceptors routes calls made through
            // those interfaces via interface proxies.
            builder.Register<ISalesInvoiceAPI>(
                    (c, _) => new SalesInvoiceServerAPI(
                        c.Resolve<IAPIServiceAggregate>(),
                        c.Resolve<Finance.Server.ProjectAccounting.IProjectItemSDAO>(),
                        c.Resolve<TradingInstrumentGroupValidator<SalesInvoiceDTO>>(),
                        c.Resolve<ILedgerInvoiceSDAO>(),
                        c.Resolve<Finance.Server.NominalLedger.INominalAccountSDAO>(),
                        c.Resolve<Finance.Server.NominalLedger.INominalTransactionAnalysisSDAO>(),
                        c.Resolve<ICustomerDAO>(),
                        c.ResolveOptional<Sage200.Types.IPrintingService>()))
                .As<Sage200.Types.Interfaces.IS200BusinessAPI>()
                .As<API.Types.Interfaces.IBusinessAPI>()
                .EnableInterfaceInterceptors()
                .As<ILedgerInvoiceAPI<SalesInvoiceDTO>, ILedgerAPI>()
                .As<ISalesInvoiceAPI>()
                .As<ILedgerInvoiceAPI>()
                .InstancePerLifetimeScope();




            builder.RegisterType<SalesInvoiceValidator>()
                .As<TradingInstrumentValidator<SalesInvoiceDTO>>();

            builder.RegisterType<SalesInvoiceDetailValidator>()
                .As<TradingInstrumentDetailValidator>();

            // This is a named registration only. The validator is reached by resolving
            // IDTOValidator with the key FinalValidator, not as the default IDTOValidator.
            builder.RegisterType<TradingInstrumentFinalValidator<SalesInvoiceDTO, SalesInvoiceDetailDTO>>()
                .Named<IDTOValidator>("FinalValidator");

            builder.RegisterType<SLProjectAnalysisValidator>().As<ProjectAnalysisValidator>();
            
            
            // Property injection sets Resources to a list holding only the UK ledger message map
            // type each time a MessageSource is built.
            builder.RegisterType<MessageSource>()
                .As<IMessageSource>()
                .WithProperty("Resources", new System.Collections.Generic.List<System.Type>() { typeof(ledgerMessageMapUK) });
        }


    }

    public class SalesInvoiceExLicence : LicenceService
    {
        private const string PRODUCT_CODE = "ES200SLISTPR";
        private const string ENTERPRISE_PRODUCT_CODE = "ES200SLIENPR";
        
        public override string ProductCode => PRODUCT_CODE;
        public override string EnterpriseProductCode => ENTERPRISE_PRODUCT_CODE;
    }

    public class SalesInvoiceLicence : LicenceService
    {
        private const string PRODUCT_CODE = "ES200SLISTPR";
        private const string ENTERPRISE_PRODUCT_CODE = "ES200SLIENPR";

        public override string ProductCode => PRODUCT_CODE;
        public override string EnterpriseProductCode => ENTERPRISE_PRODUCT_CODE;
    }
}
