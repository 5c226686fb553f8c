/*
 * Links the shared ledger allocation validator to the purchase ledger by fixing the ledger number
 * and supplying purchase-specific ways to create an adjustment and find the trader.
 */
using Prilelia.API.Types;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger.Allocation;
using Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting;
using Sage.Accounting.TradeLedger;
using Sage.ObjectStore;
using Sage.Accounting.PurchaseLedger;

namespace Prilelia.Sage200.PurchaseLedgerAllocation.Server.Validation
{
    public class PurchaseLedgerAllocationValidator : LedgerAllocationValidator<PurchaseAllocationDTO>
    {
        /// <summary>
        /// PurchaseLedger is passed to the base, which validates PurchaseAllocationDTO against that
        /// ledger.
        /// </summary>
        public PurchaseLedgerAllocationValidator(IValidatorServiceAggregate validatorServiceAggregate)
            : base(validatorServiceAggregate, LedgerNumberEnum.PurchaseLedger)
        {
        }

        protected override TradingAllocationAdjustment CreateTradingAllocationAdjustment()
        {
            // Each call returns a new, empty purchase allocation adjustment from the factory.
            return PurchaseAllocationAdjustmentFactory.Factory.CreateNew();
        }

        protected override Sage.Accounting.TradeLedger.Trader FindTrader(string account)
        {
            // Supplier lookup is delegated to the static FindSupplier on
            // PurchaseLedgerItemValidator.
            return PurchaseLedgerItemValidator.FindSupplier(account);
        }
    }
}
