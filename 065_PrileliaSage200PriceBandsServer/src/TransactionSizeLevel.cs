namespace Prilelia.Sage200.PriceBands.Server
{
    /// <summary>
    /// How a price band save is split into Sage transactions: one for every band of the batch
    /// (the DTO's default, 1), or one for each band.
    /// </summary>
    public enum TransactionSizeLevel
    {
        AllPriceBands = 1,
        IndividualPriceBands = 2
    }
}
