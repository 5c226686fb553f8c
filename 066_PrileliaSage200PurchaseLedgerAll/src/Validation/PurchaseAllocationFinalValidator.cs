/*
 * Specialises the final allocation check for supplier payments by supplying the
 * duplicate-reference message key and the rule for matching an entry to a bank instrument.
 */
using Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.TradeLedger;

namespace Prilelia.Sage200.PurchaseLedgerAllocation.Server.Validation
{
    public class PurchaseAllocationFinalValidator : LedgerAllocationFinalValidator
    {
        public PurchaseAllocationFinalValidator(IValidatorServiceAggregate validatorServiceAggregate)
            : base(validatorServiceAggregate)
        {

        }

        protected override string GetDuplicateReferenceMessage
        {
            get
            {
                // The key returned when a duplicate reference is found.
                return "PaymentDuplicateReference";
            }
        }

        protected override bool IsEqualReference(TradingAllocationEntryView entry, TradingBankInstrument bankInstrument)
        {
            // Both arguments are cast to their purchase types, so passing other trading types
            // throws InvalidCastException. The IDs are compared as strings: posted entry ID 1234
            // against supplier tran ID 1234 gives true.
            return ((PurchaseBankPaymentInstrument)bankInstrument).ActualPostedAccountEntryID.ToString().Equals(((PurchaseAllocationEntryView)entry).PLPostedSupplierTranID.ToString());
        }
    }
}
