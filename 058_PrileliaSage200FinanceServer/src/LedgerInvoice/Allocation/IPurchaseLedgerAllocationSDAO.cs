namespace Prilelia.Sage200.Finance.Server.LedgerInvoice.Allocation
{
    /// <summary>
    /// Allocation data of the purchase ledger (suppliers).
    /// </summary>
    public interface IPurchaseLedgerAllocationSDAO : ILedgerAllocationSDAO
    {
    }
}
