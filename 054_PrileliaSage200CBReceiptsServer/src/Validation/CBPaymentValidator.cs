/*
 * Supplies the payment-specific parts of a cash book instrument validator: a module name of
 * "payment" and an instrument factory choice that builds a bank payment instrument, plain or
 * taxed, depending on the DTO's non-VAT flag.
 */
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting.CashBook;

namespace Prilelia.Sage200.CBReceipts.Server.Validation
{
    public class CBPaymentValidator : CBInstrumentBaseValidator
    {
        public CBPaymentValidator(IValidatorServiceAggregate validatorServiceAggregate, ITaxCodesAndTypesSDAO taxAndTypeCodesSdao)
            : base(validatorServiceAggregate, taxAndTypeCodesSdao)
        {
        }

        protected override string CurrentModuleName => "payment";

        protected override BankSettlementJournalInstrument CreateInstrument(CBCommonDTO dto)
        {
            // Comparing with true means a null flag takes the taxed branch, just as false does.
            if (dto.IsNonVatable == true)
            {
                return BankPaymentJournalInstrumentFactory.Factory.CreateNew();
            }
            return BankTaxPaymentJournalInstrumentFactory.Factory.CreateNew();
        }
    }
}
