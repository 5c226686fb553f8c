namespace Prilelia.Excelerator.Sage200.Services.LedgerAllocation
{
    /// <summary>
    /// Determines the operation to be performed
    /// </summary>
    public enum CashAllocationMode
    {
        /// <summary>
        /// Cash receipt only, will also setup any unallocated amount between bills and cash
        /// </summary>
        CashOnly,

        /// <summary>
        /// Cash receipt with ability to select bills for allocation
        /// </summary>
        CashAndAllocate,


        /// <summary>
        /// Bill only allocation side, cash transaction (with bill)
        /// </summary>
        AllocationOnly
    }
}
