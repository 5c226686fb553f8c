using Prilelia.Sage200.Common.Validation;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation;
using Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Validation;
using Sage.Accounting;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.TradeLedger;

namespace Validation
{
    /// <summary>
    /// Validates a sales allocation request.
    /// </summary>
    public class SalesLedgerAllocationValidator : LedgerAllocationValidator<SalesAllocationDTO>
    {
        /// <summary>
        /// Creates a new <see cref="SalesLedgerAllocationValidator"/>
        /// </summary>
        /// <param name="validatorServiceAggregate">Aggregator for providing DAO implementation for validation</param>
        /// <param name="ledgerType">Ledger type</param>
        public SalesLedgerAllocationValidator(IValidatorServiceAggregate validatorServiceAggregate, LedgerNumberEnum ledgerType) : base(validatorServiceAggregate, ledgerType)
        {
        }
        /// <summary>
        /// Supplies the sales flavour of the adjustment object the base validator works on, so the
        /// base stays ledger-neutral.
        /// </summary>
        protected override TradingAllocationAdjustment CreateTradingAllocationAdjustment()
        {
            // Each call builds a new adjustment from the sales ledger factory; nothing is cached
            // or shared between requests.
            return SalesAllocationAdjustmentFactory.Factory.CreateNew();
        }
    }
}
