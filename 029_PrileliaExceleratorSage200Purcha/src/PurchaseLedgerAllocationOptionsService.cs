using Prilelia.Excelerator.Sage200.LedgerAllocation;

namespace Prilelia.Excelerator.Sage200.PurchaseLedgerAllocation
{
    /// <summary>
    /// The shared ledger allocation options under the purchase ledger application name.
    /// </summary>
    public class PurchaseLedgerAllocationOptionsService : LedgerAllocationOptionsService
    {
        protected override string ApplicationName => "Sage200PurchaseLedgerAllocationExcelerator";
    }
}
