/*
 * Specialises project-analysis validation for purchase invoices and credit notes. It caches the
 * purchase ledger's extra-analysis setting and picks the analysis coordinator by instrument type.
 * After the base class populates an analysis item, it copies a non-zero ValueToBill onto that
 * item.
 */
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.ProjectAccounting;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Validation;
using Prilelia.Sage200.Finance.Server.Validation.Ledger;
using Prilelia.DTO.Base.Interfaces;
using Sage.Accounting.ProjectCosting;
using Sage.Accounting.ProjectCosting.Integration;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.TradeLedger;
using TradingNotificationInstrument = Sage.Accounting.TradeLedger.TradingNotificationInstrument;

namespace Prilelia.Sage200.PLInvoice.Server.Validation
{
    public class PLProjectAnalysisValidator : ProjectAnalysisValidator
    {
        private bool? _allowedAdditionalTransactionAnalysis;

        public PLProjectAnalysisValidator(
            INominalAccountSDAO nominalAccountSDAO,
            IProjectItemSDAO projectItemSDAO,
            IProjectCodeSDAO projectCodeSDAO,
            ITaxCodesAndTypesSDAO taxAndTypeCodesSDAO,
            ICacheManager cacheManager)
            : base(
                    nominalAccountSDAO,
                    projectItemSDAO,
                    projectCodeSDAO,
                    taxAndTypeCodesSDAO,
                    cacheManager)
        {
        }

        protected override bool AllowAdditionalTransAnalysis()
        {
            // The setting is read once per validator instance and cached; the ledger's type must
            // be TradeLedger, or the cast throws.
            if (!_allowedAdditionalTransactionAnalysis.HasValue)
            {
                var tradeLedger = (TradeLedger)PurchaseModuleFactory.Factory.Fetch().Ledger;
                _allowedAdditionalTransactionAnalysis = tradeLedger.AllowAdditionalTransAnalysis;
            }

            return _allowedAdditionalTransactionAnalysis.Value;
        }

        protected override PCProjectTradingAnalysisCoordinator CreateProjectAnalysis(TradingNotificationInstrument tradingNotificationInstrument)
        {
            // Any instrument that is not a PurchaseInvoiceInstrument, credit notes included, gets
            // the credit-note coordinator.
            if (tradingNotificationInstrument is PurchaseInvoiceInstrument)
            {
                return PCProjectPurchaseInvoiceAnalysisCoordinatorFactory.Factory.CreateNew(tradingNotificationInstrument);
            }
            else
            {
                return PCProjectPurchaseCreditNoteAnalysisCoordinatorFactory.Factory.CreateNew(tradingNotificationInstrument);
            }
        }

        protected override bool PopulateProjectAnalysisValues(
            LedgerDetailDTO ledgerDetailDto,
            PCProjectAnalysisItem projectAnalysisItem)
        {
            bool returnValue = base.PopulateProjectAnalysisValues(ledgerDetailDto, projectAnalysisItem);

            // If the base population fails, ValueToBill is not applied and the failure is returned
            // unchanged.
            if (!returnValue)
            {
                return returnValue;
            }

            // A null or zero ValueToBill leaves the item as it is. For example, 0 is skipped,
            // while 125.50 is copied to the item.
            if (ledgerDetailDto.ProjectAccountingDTO.ValueToBill.HasValue)
            {
                if (ledgerDetailDto.ProjectAccountingDTO.ValueToBill.Value != decimal.Zero)
                {
                    // The analysis item must be a PCProjectCostAnalysisItem here, or the cast
                    // throws InvalidCastException.
                    var projectCostAnalysis = (PCProjectCostAnalysisItem)projectAnalysisItem;
                    projectCostAnalysis.ValueToBill = ledgerDetailDto.ProjectAccountingDTO.ValueToBill.Value;
                }
            }

            return returnValue;
        }

        protected override string NarrativePrefix
        {
            // The same "PI" prefix is used for credit notes as for invoices.
            get { return "PI"; }
        }
    }
}
