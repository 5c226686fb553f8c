/*
 * Gives the receipt counterpart of the payment validator: it names its module "receipt" and
 * creates a plain bank receipt instrument when the DTO is flagged non-VAT, or a taxed receipt
 * instrument otherwise.
 */
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting.CashBook;

namespace Prilelia.Sage200.CBReceipts.Server.Validation
{
    public class CBReceiptValidator : CBInstrumentBaseValidator
    {
        public CBReceiptValidator(IValidatorServiceAggregate validatorServiceAggregate, ITaxCodesAndTypesSDAO taxAndTypeCodesSdao)
            : base(validatorServiceAggregate, taxAndTypeCodesSdao)
        {
        }

        protected override string CurrentModuleName => "receipt";

        protected override BankSettlementJournalInstrument CreateInstrument(CBCommonDTO dto)
        {
            // A null IsNonVatable fails the == true test, so it yields the taxed receipt
            // instrument.
            if (dto.IsNonVatable == true)
            {
                return BankReceiptJournalInstrumentFactory.Factory.CreateNew();
            }
            return BankTaxReceiptJournalInstrumentFactory.Factory.CreateNew();
        }
    }
}
