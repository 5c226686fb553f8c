/*
 * Adds the receipt-side registrations on top of the shared cash book bindings: the receipts server
 * API, the validator classes that check receipt headers, details, tax and amounts, and the
 * receipts module access check. Apart from the API class, the CBInstrumentBaseValidator
 * implementation, the project analysis flag and the access check, the list matches the payment
 * bindings type for type.
 */
using Autofac;
using Autofac.Extras.DynamicProxy;
using Prilelia.API.Common;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.CBReceipts.Server.Validation;
using Prilelia.Sage200.CBReceipts.Server.Validation.Detail;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.ProjectAccounting;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Types.Interfaces;

namespace Prilelia.Sage200.CBReceipts.Server
{
    public class CBReceiptObjectBindings : CBCommonObjectBindings
    {
        protected override void Load(ContainerBuilder builder)
        {
            // Shared registrations must be in place first, since the analysis validator factory
            // below resolves four of them.
            base.Load(builder);

            // Resolved once per lifetime scope and wrapped for interface interceptors; the
            // printing service is optional, and when it is null PrintCashBook runs the report
            // itself.
            builder.Register<Finance.Types.CashBook.ICBReceiptsAPI>((c, _) => new CBReceiptsServerAPI(c.Resolve<ICBServiceAggregate>(),
                    c.ResolveOptional<IPrintingService>()))
                .As<IS200BusinessAPI, IBusinessAPI>()
                .As<Finance.Types.CashBook.ICBReceiptsAPI>()
                .EnableInterfaceInterceptors()
                .InstancePerLifetimeScope();

            builder.RegisterType<CBReceiptValidator>().As<CBInstrumentBaseValidator>();
            builder.RegisterType<HeaderValidatorGroup>();
            builder.RegisterType<HeaderIgnoreValidatorGroup>();
            builder.RegisterType<InstrumentTaxValidator>();
            builder.RegisterType<ChequeAmountValidator>();
            builder.RegisterType<FinalValidatorGroup>();
            builder.RegisterType<CBReceiptFinalValidator>();
            builder.RegisterType<DetailValidatorGroup>();
            // Registering a type as itself is what RegisterType does by default, so this behaves
            // like the plain registration in the payment bindings.
            builder.RegisterType<CBReceiptDetailValidator>().As<CBReceiptDetailValidator>();
            // Passes false as the first argument where the payment bindings pass true; the other
            // four arguments are data access services from the shared bindings.
            builder.Register(c => new CBReceiptsProjectAnalysisValidator(false, 
                c.Resolve<ITaxCodesAndTypesSDAO>(),
                c.Resolve<INominalAccountSDAO>(),
                c.Resolve<IProjectCodeSDAO>(),
                c.Resolve<IProjectItemSDAO>()));

            builder.RegisterType<DetailGrossAmountValidator>();
            builder.RegisterType<DetailTaxValidator>();
            builder.RegisterType<DetailTaxAmountValidator>();

            builder.RegisterType<DetailDataValidatorGroup>();
            builder.RegisterType<DetailDataValidator>();
            
            builder.RegisterType<CBReceiptsListValidatorGroup>();

            builder.Register<IModuleAccessCheck>((c,p) => new CBReceiptsModuleAccessCheck(c.Resolve<IAuthorisationCheck>()));
        }
    }
}
