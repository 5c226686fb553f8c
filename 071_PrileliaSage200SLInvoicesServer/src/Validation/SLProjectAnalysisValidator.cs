/*
 * Sales ledger project analysis validator. It gives the SI narrative prefix, builds a sales
 * invoice project analysis coordinator from an instrument, and reads the ledger's additional
 * transaction analysis setting once per instance.
 */
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.ProjectAccounting;
using Prilelia.Sage200.Finance.Server.Validation;
using Sage.Accounting.ProjectCosting.Integration;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.TradeLedger;

namespace Prilelia.Sage200.SLInvoices.Server.Validation
{
    public class SLProjectAnalysisValidator: ProjectAnalysisValidator
    {
        /// <summary>
        /// Stays null until the first AllowAdditionalTransAnalysis call, then holds the ledger
        /// setting for the life of this validator.
        /// </summary>
        private bool? _allowedAdditionalTransactionAnalysis;

        public SLProjectAnalysisValidator(INominalAccountSDAO nominalAccountSDAO, IProjectItemSDAO projectItemSDAO, IProjectCodeSDAO projectCodeSDAO, Finance.Server.ITaxCodesAndTypesSDAO taxAndTypeCodesSDAO, Prilelia.DTO.Base.Interfaces.ICacheManager cacheManager)
            : base(nominalAccountSDAO, projectItemSDAO, projectCodeSDAO, taxAndTypeCodesSDAO, cacheManager)
        { }

        protected override bool AllowAdditionalTransAnalysis()
        {
            // Only the first call fetches the ledger settings, so this instance never sees a later
            // change. Autofac builds a new validator on each resolution because no lifetime is
            // set.
            if (!_allowedAdditionalTransactionAnalysis.HasValue)
            {
                _allowedAdditionalTransactionAnalysis = SalesModuleFactory.Factory.Fetch().Ledger.AllowAdditionalTransAnalysis;
            }

            return _allowedAdditionalTransactionAnalysis.Value;
        }

        protected override string NarrativePrefix => "SI";

        protected override PCProjectTradingAnalysisCoordinator CreateProjectAnalysis(TradingNotificationInstrument tradingNotificationInstrument)
        {
            return PCProjectSalesInvoiceAnalysisCoordinatorFactory.Factory.CreateNew(tradingNotificationInstrument);
        }
    }
}
