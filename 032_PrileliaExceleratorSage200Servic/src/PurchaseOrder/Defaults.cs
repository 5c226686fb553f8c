namespace Prilelia.Excelerator.Sage200.Services.PurchaseOrder
{
    /// <summary>
    /// Values the purchase order layout falls back to when its option is not set.
    /// </summary>
    public static class Defaults
    {
        /// <summary>The number of requested dates per line (the NoOfRequestedDates option's default).</summary>
        public const int MaxMultiRequestedDates = 5;
    }
}
