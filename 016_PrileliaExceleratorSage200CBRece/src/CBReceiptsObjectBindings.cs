/*
 * Registers the receipt-specific components in Autofac on top of the common cash book bindings.
 * The excelerator is exposed as the "Excelerator"-named ExceleratorBase, one per lifetime scope.
 * The metadata source is switched into receipt mode on activation, and the options provider is
 * registered.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.Services.CB;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;

namespace Prilelia.Excelerator.Sage200.CBReceipts
{
    public class CBReceiptsObjectBindings : CBCommonObjectBindings<CBReceiptBaseDTO, CBReceiptDTO, CBReceiptDetailDTO>
    {
        protected override void Load(ContainerBuilder builder)
        {
            base.Load(builder);
            builder.RegisterType<CBReceiptsExcelerator>()
               .Named("Excelerator", typeof(CBReceiptsExcelerator))
               .As<Excelerator.Core.ExceleratorBase>()
               .InstancePerLifetimeScope();

            // IsReceipt is set in OnActivated, so every resolved instance is configured for
            // receipts before use.
            builder.RegisterType<CBReceiptsStandardExcelMetaDataSource>()
                .As<IExcelMetaDataSource>()
                .OnActivated(v =>
                                 { v.Instance.IsReceipt = true; })
                ;

            builder.RegisterType<CBReceiptOptionsProvider>()
                .As<IOptionsConfigurationService>()
                .InstancePerLifetimeScope();
        }
    }
}
