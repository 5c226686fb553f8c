/*
 * Supplies the payment-specific pieces of the shared cash book excelerator, namely the transaction
 * description, the help pages and how a saved payment batch is referenced, while CBExceleratorBase
 * does the rest with the payment DTO types.
 */
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBPayments;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using Prilelia.Sage200.Finance.Types.CashBook;
using Prilelia.Excelerator.Sage200.Services.CB;
using Prilelia.Excelerator.Types.Browse;

namespace Prilelia.Excelerator.Sage200.CBReceipts
{
    public class CBPaymentsExcelerator : CBExceleratorBase<CBPaymentDTO, CBPaymentDetailDTO>
    {
        /// <summary>
        /// The service aggregate goes straight to the base class; this type keeps no state of its
        /// own.
        /// </summary>
        public CBPaymentsExcelerator(IS200ExceleratorBaseServiceAggregate serviceAggregate) : base(serviceAggregate)
        {
        }

        protected override string TransactionTypeDesc => "Payment";
        /// <summary>
        /// Each help page property points to the payments section for its step: saving, options and
        /// value calculation.
        /// </summary>
        protected override string SaveHelpPage => "https://help.example/articles/#!sage-200-excelerator-online-help-publication/cashbook-payments-saving";
        protected override string OptionsHelpPage => "https://help.example/articles/#!sage-200-excelerator-online-help-publication/cashbook-payments-options";
        protected override string CalculateValuesHelpPage => "https://help.example/articles/#!sage-200-excelerator-online-help-publication/cashbook-payments-calculate-values";

        /// <summary>
        /// The reference shown is the cheque number of the first payment, so the saved batch needs
        /// at least one.
        /// </summary>
        protected override string GetReference(Prilelia.DTO.Base.Core.IMainBusinessObject dto) => 
            ((CBCommonDTO)(((CBPaymentBaseDTO)dto).CBPaymentList)[0]).ChequeNo;
    }
}
