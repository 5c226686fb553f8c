namespace Prilelia.Excelerator.Sage200.Services.Ledger
{
    /// <summary>
    /// The transaction levels of the metadata: 1 for a transaction's header, 2 for its lines.
    /// </summary>
    public static class TransactionLevel
    {
        public const int Header = 1;
        public const int Detail = 2;
    }
}
