/*
 * Adapts the shared project analysis validator to the sales ledger. It caches the ledger's
 * additional-analysis setting, uses "SI" as the narrative prefix and builds a sales invoice
 * project costing coordinator for each trading instrument.
 */
using Prilelia.Sage200.Finance.Server.Validation;
using Sage.Accounting.ProjectCosting.Integration;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.TradeLedger;
using Sage.Common.Syscon;

namespace Prilelia.Sage200.SLInvoices.Server.Validation
{
    public partial class SLProjectAnalysisValidator : ProjectAnalysisValidator
    {
        public SLProjectAnalysisValidator()
        {
           
        }
        /// <summary>
        /// The ledger setting is read once per validator and cached in a nullable field, so later
        /// changes to the ledger are not seen by this instance.
        /// </summary>
        protected override bool AllowAdditionalTransAnalysis()
        {
            if (!_allowedAdditionalTransactionAnalysis.HasValue)
            {
                _allowedAdditionalTransactionAnalysis = SalesModuleFactory.Factory.Fetch().Ledger.AllowAdditionalTransAnalysis;
            }
            return _allowedAdditionalTransactionAnalysis.Value;
        }

        /// <summary>
        /// A String Value to denote the Prefix for the narrative depending on the sub module
        /// </summary>
        protected override string NarrativePrefix => "SI";

        /// <summary>
        /// Wraps the instrument in a coordinator built by the sales invoice project costing
        /// factory.
        /// </summary>
        protected override PCProjectTradingAnalysisCoordinator CreateProjectAnalysis(TradingNotificationInstrument tradingNotificationInstrument)
        {
            return PCProjectSalesInvoiceAnalysisCoordinatorFactory.Factory.CreateNew(tradingNotificationInstrument);
        }

    }
}
