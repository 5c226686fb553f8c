namespace Prilelia.Sage200.Finance.Server.LedgerInvoice.Allocation
{
    /// <summary>
    /// Allocation data of the sales ledger (customers).
    /// </summary>
    public interface ISalesLedgerAllocationSDAO : ILedgerAllocationSDAO
    {
    }
}
