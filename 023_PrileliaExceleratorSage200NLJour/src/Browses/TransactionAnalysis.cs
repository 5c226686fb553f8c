/*
 * Lists nominal transaction analyses, with the nominal ledger services supplying the data source.
 */
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Types.Browse;

namespace Prilelia.Excelerator.Sage200.NLJournals.Browses
{
    public class TransactionAnalysis : ServiceCodeAndNameBrowse
    {
        /// <summary>
        /// GetNominalTransactionAnalyses is passed as a delegate, so the base calls it, not this
        /// constructor.
        /// </summary>
        public TransactionAnalysis(INLBrowseServiceParams browseServiceParams)
            : base(browseServiceParams.NLBrowseServices.GetNominalTransactionAnalyses, browseServiceParams, "NLJournalsTransactionAnalysis")
        {
        }

        protected override string FormCaption => "Transaction Analysis";
    }
}
