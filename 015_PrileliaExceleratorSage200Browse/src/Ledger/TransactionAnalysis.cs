namespace Prilelia.Excelerator.Sage200.Browses.Ledger
{
    /// <summary>
    /// TDetail is not used by this class; it only keeps the generic shape of the other ledger
    /// browses.
    /// </summary>
    public class TransactionAnalysis<TDetail>: ServiceCodeAndNameBrowse
    {
        protected override string FormCaption => "Transaction Analysis";
    }
}
