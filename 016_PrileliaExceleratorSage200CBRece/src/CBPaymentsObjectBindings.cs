/*
 * Extends the shared cash book bindings with the payment DTO types and adds the payment options,
 * excelerator and metadata source.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.Services.CB;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBPayments;
using Autofac.Events;

namespace Prilelia.Excelerator.Sage200.CBReceipts
{
    public class CBPaymentsObjectBindings : CBCommonObjectBindings<CBPaymentBaseDTO, CBPaymentDTO, CBPaymentDetailDTO>
    {
        protected override void Load(ContainerBuilder builder)
        {
            // The shared registrations go first, so the payment ones below come later and win for
            // any service both provide.
            base.Load(builder);

            builder.RegisterType<CBPaymentOptionsProvider>()
                .As<IOptionsConfigurationService>().InstancePerLifetimeScope();

            // One excelerator per lifetime scope, exposed both as ExceleratorBase and under the
            // key "Excelerator".
            builder.RegisterType<CBPaymentsExcelerator>()
                .As<Excelerator.Core.ExceleratorBase>()
                .Named("Excelerator", typeof(CBPaymentsExcelerator)).InstancePerLifetimeScope();

            builder.RegisterType<CBPaymentsExcelMetaDataSource>()
                .As<IExcelMetaDataSource>().OnActivating(v =>
                {
                    // OnActivating runs on every new instance before it is handed out, marking the
                    // shared metadata source as the payments variant.
                    v.Instance.IsReceipt = false;
                });
        }
    }
}
