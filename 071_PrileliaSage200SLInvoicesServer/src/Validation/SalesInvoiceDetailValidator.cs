/*
 * Line-level validator for sales invoices. It gives the base detail validator the SI narrative
 * prefix and a lazily cached sales ledger setting for additional transaction analysis.
 */
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.Validation;
using Sage.Accounting.SalesLedger;

namespace Prilelia.Sage200.SLInvoices.Server.Validation
{
    public class SalesInvoiceDetailValidator : TradingInstrumentDetailValidator
    {
        public SalesInvoiceDetailValidator(INominalAccountSDAO nominalAccountSDAO, ICacheManager cacheManager)
            :base(nominalAccountSDAO, cacheManager)
        { }

        private bool? _allowAdditionalTransactionAnalysis;

        protected override bool AllowAdditionalTransAnalysis()
        {
            // The first call reads the sales ledger setting and caches it; every later call on
            // this instance returns the cached value.
            if (!_allowAdditionalTransactionAnalysis.HasValue)
            {
                _allowAdditionalTransactionAnalysis = SalesModuleFactory.Factory.Fetch().Ledger.AllowAdditionalTransAnalysis;
            }

            return _allowAdditionalTransactionAnalysis.Value;

        }

        protected override string NarrativePrefix => "SI";

    }
}
