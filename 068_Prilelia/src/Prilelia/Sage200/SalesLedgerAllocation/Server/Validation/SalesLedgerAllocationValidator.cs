/*
 * Sales-ledger allocation validator for SalesAllocationDTO. The base runs with the sales ledger
 * number, looks customers up through the receipt validator's static finder and works on new sales
 * allocation adjustments.
 */
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation;
using Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.TradeLedger;

namespace Prilelia.Sage200.SalesLedgerAllocation.Server.Validation
{
    public class SalesLedgerAllocationValidator : LedgerAllocationValidator<SalesAllocationDTO>
    {
        public SalesLedgerAllocationValidator(IValidatorServiceAggregate validatorServiceAggregate)
            : base(validatorServiceAggregate, LedgerNumberEnum.SalesLedger)
        {
        }

        protected override Trader FindTrader(string account)
        {
            return SalesLedgerReceiptValidator.FindCustomer(account);
        }
        
        protected override TradingAllocationAdjustment CreateTradingAllocationAdjustment()
        {
            // A new adjustment comes from the factory on each call; none is reused.
            return SalesAllocationAdjustmentFactory.Factory.CreateNew();
        }
    }
}
