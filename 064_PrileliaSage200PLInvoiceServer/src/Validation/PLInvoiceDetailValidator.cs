/*
 * Validates purchase-invoice detail lines. It adds two things to the shared detail validator: the
 * purchase ledger's setting for extra transaction analysis, and a "PI" narrative prefix.
 */
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.Validation;
using Prilelia.DTO.Base.Interfaces;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.TradeLedger;

namespace Prilelia.Sage200.PLInvoice.Server.Validation
{
    public class PLInvoiceDetailValidator : TradingInstrumentDetailValidator
    {
        private bool? _allowedAdditionalTransactionAnalysis;

        public PLInvoiceDetailValidator(
            INominalAccountSDAO nominalAccountSDAO,
            ICacheManager cacheManager)
            : base(nominalAccountSDAO, cacheManager)
        {
        }

        protected override bool AllowAdditionalTransAnalysis()
        {
            // The ledger setting is read once per validator instance and then cached, so this
            // instance does not see later changes to the ledger setting.
            if (!_allowedAdditionalTransactionAnalysis.HasValue)
            {
                // The purchase module's ledger must be a TradeLedger, or this cast throws
                // InvalidCastException.
                var tradeLedger = (TradeLedger)PurchaseModuleFactory.Factory.Fetch().Ledger;
                _allowedAdditionalTransactionAnalysis = tradeLedger.AllowAdditionalTransAnalysis;
            }

            return _allowedAdditionalTransactionAnalysis.Value;
        }

        protected override string NarrativePrefix
        {
            get { return "PI"; }
        }
    }
}
