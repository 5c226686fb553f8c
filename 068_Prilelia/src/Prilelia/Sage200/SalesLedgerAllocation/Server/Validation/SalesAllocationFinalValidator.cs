/*
 * Final check for sales allocations, giving the base validator the message key for duplicate
 * receipt references and a sales-specific way to compare references.
 */
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.TradeLedger;

namespace Prilelia.Sage200.SalesLedgerAllocation.Server.Validation
{
    public class SalesAllocationFinalValidator : LedgerAllocationFinalValidator
    {
        public SalesAllocationFinalValidator(IValidatorServiceAggregate validatorServiceAggregate) : base(validatorServiceAggregate)
        {
        }

        protected override string GetDuplicateReferenceMessage
        {
            get
            {
                return "ReceiptDuplicateReference";
            }
        }

        protected override bool IsEqualReference(TradingAllocationEntryView entry, TradingBankInstrument bankInstrument)
        {
            // Both arguments are cast to their sales types, so any other instrument or entry type
            // throws InvalidCastException; the IDs match when their string forms are equal.
            return ((SalesBankReceiptInstrument)bankInstrument).ActualPostedAccountEntryID.ToString().Equals(((SalesAllocationEntryView)entry).SLPostedCustomerTranID.ToString());
        }
    }
}
