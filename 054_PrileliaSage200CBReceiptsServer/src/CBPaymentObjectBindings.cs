/*
 * Adds the payment-side registrations on top of the shared cash book bindings: the server API that
 * business calls go through, the validator classes used to check entries, and the module access
 * check. The API is built by hand from the aggregate and an optional printing service, exposed
 * under three interfaces, proxied for interface interceptors and shared within each lifetime
 * scope.
 */
using Autofac;
using Autofac.Extras.DynamicProxy;
using Prilelia.API.Common;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.CBReceipts.Server.Validation;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.ProjectAccounting;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Types.Interfaces;

namespace Prilelia.Sage200.CBReceipts.Server
{
    public class CBPaymentObjectBindings : CBCommonObjectBindings
    {
        protected override void Load(ContainerBuilder builder)
        {
            // The shared data access registrations come first, and the project analysis factory
            // below resolves four of them.
            base.Load(builder);

            // ResolveOptional yields null when no printing service is registered, and
            // PrintCashBook then runs the report directly instead.
            builder.Register<Finance.Types.CashBook.ICBReceiptsAPI>((c, _) => new CBPaymentsServerAPI(c.Resolve<ICBServiceAggregate>(),
                    c.ResolveOptional<IPrintingService>()))
                .As<IS200BusinessAPI, IBusinessAPI>()
                .As<Finance.Types.CashBook.ICBReceiptsAPI>()
                .EnableInterfaceInterceptors()
                .InstancePerLifetimeScope();

            builder.RegisterType<CBPaymentValidator>().As<CBInstrumentBaseValidator>();
            builder.RegisterType<HeaderValidatorGroup>();
            builder.RegisterType<HeaderIgnoreValidatorGroup>();
            builder.RegisterType<InstrumentTaxValidator>();
            builder.RegisterType<ChequeAmountValidator>();
            builder.RegisterType<FinalValidatorGroup>();
            builder.RegisterType<CBReceiptFinalValidator>();
            builder.RegisterType<DetailValidatorGroup>();
            builder.RegisterType<CBReceiptDetailValidator>();
            // The first constructor argument is true here, while the receipt bindings pass false;
            // how the flag is used is up to the validator's constructor.
            builder.Register(c => new Validation.Detail.CBReceiptsProjectAnalysisValidator(true,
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
            // Access checks resolve to the payment rules, built around whatever authorisation
            // check the container holds.
            builder.Register<IModuleAccessCheck>((c,p) => new CBPaymentsModuleAccessCheck(c.Resolve<IAuthorisationCheck>()));
        }
    }
}
