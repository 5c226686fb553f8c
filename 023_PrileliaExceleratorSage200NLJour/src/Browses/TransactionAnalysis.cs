using Prilelia.Excelerator.Sage200.Browses;

namespace Prilelia.Excelerator.Sage200.NLJournals.Browses
{
    public class TransactionAnalysis : ServiceCodeAndNameBrowse
    {
        /// <summary>
        /// Transaction analysis codes keep the base behaviour; only the caption differs.
        /// </summary>
        protected override string FormCaption => "Transaction Analysis";
    }
}
