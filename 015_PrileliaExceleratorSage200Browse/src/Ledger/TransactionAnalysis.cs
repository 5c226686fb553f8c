/*
 * Browse of nominal transaction analyses. The base code-and-name browse gets its rows from the NL
 * browse services, and this class sets only the form caption.
 */
namespace Prilelia.Excelerator.Sage200.Browses.Ledger
{
    public class TransactionAnalysis<TDetail>: ServiceCodeAndNameBrowse
    {
        /// <summary>
        /// The method group is passed as a delegate without being called, so the base decides when
        /// rows are fetched.
        /// </summary>
        public TransactionAnalysis(Prilelia.Sage200.Finance.Types.Browse.INLBrowseServices nlBrowseServices,
            Prilelia.Excelerator.Sage200.Types.Browse.IBrowseServiceBaseParams browseServiceBaseParams, string settingsFileName)
            : base(nlBrowseServices.GetNominalTransactionAnalyses, browseServiceBaseParams, settingsFileName)
        {
        }

        protected override string FormCaption => "Transaction Analysis";
    }
}
