using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Types.Data.Core;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBPayments;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using Prilelia.Sage200.Finance.Types.CashBook;
using Prilelia.Sage200.System.Types.SystemManager;
using Prilelia.Excelerator.Sage200.Services.CB;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Types.Model;

namespace Prilelia.Excelerator.Sage200.CBReceipts
{
    /// <summary>
    /// Payment entry screen, built on the shared cash book base with payment header and detail
    /// types.
    /// </summary>
    public class CBPaymentsExcelerator : CBExceleratorBase<CBPaymentDTO, CBPaymentDetailDTO>
    {
        public CBPaymentsExcelerator(IS200ExceleratorBaseServiceAggregate serviceAggregate) : base(serviceAggregate)
        {
        }

        protected override string TransactionTypeDesc => "Payment";
        protected override string SaveHelpPage => "https://help.example/articles/#!sage-200-excelerator-online-help-publication/cashbook-payments-saving";
        protected override string OptionsHelpPage => "https://help.example/articles/#!sage-200-excelerator-online-help-publication/cashbook-payments-options";
        protected override string CalculateValuesHelpPage => "https://help.example/articles/#!sage-200-excelerator-online-help-publication/cashbook-payments-calculate-values";

        /// <summary>
        /// The reference shown is the cheque number of the first entry in CBReceiptList. This needs
        /// dto to be a CBReceiptBaseDTO with at least one entry. Otherwise an invalid cast or an
        /// out-of-range index is thrown.
        /// </summary>
        protected override string GetReference(Prilelia.DTO.Base.Core.IMainBusinessObject dto) => 
            ((CBCommonDTO)(((CBReceiptBaseDTO)dto).CBReceiptList)[0]).ChequeNo;
    }
}
