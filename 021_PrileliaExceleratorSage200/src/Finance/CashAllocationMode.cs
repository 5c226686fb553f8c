namespace Prilelia.Excelerator.Sage200.Finance
{
	public enum CashAllocationMode
	{
		/// <summary>
		/// Records a cash amount without allocating it.
		/// </summary>
		CashOnly,

		/// <summary>
		///     Allocates a Cash Amount and adds the resulting cash allocation
		/// </summary>
		CashAndAllocate,

		/// <summary>
		///     Allocate 2 ledger items together.
		/// </summary>
		AllocationOnly
	}
}
