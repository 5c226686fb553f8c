/*
 * Adapts the trading instrument detail validator to sales invoices. It caches the sales ledger's
 * additional-analysis flag on first use, supplies the "SI" narrative prefix and is handed out
 * through one shared instance.
 */
using Prilelia.Sage200.Finance.Server.Validation;
using Sage.Accounting.SalesLedger;
using Sage.Common.Syscon;

namespace Prilelia.Sage200.SLInvoices.Server.Validation
{
    public partial class SalesInvoiceDetailValidator : TradingInstrumentDetailValidator
    {

        public SalesInvoiceDetailValidator()
        {

        }

        /// <summary>
        /// The flag is fetched from the sales ledger only while the cache is empty. After that the
        /// shared instance keeps returning the first value read.
        /// </summary>
        protected override bool AllowAdditionalTransAnalysis()
        {
            if (!_allowAdditionalTransactionAnalysis.HasValue)
            {
                _allowAdditionalTransactionAnalysis = SalesModuleFactory.Factory.Fetch().Ledger.AllowAdditionalTransAnalysis;
            }
            return _allowAdditionalTransactionAnalysis.Value;
        }

        /// <summary>
        /// A String Value to denote the Prefix for the narrative depending on the sub module
        /// </summary>
        protected override string NarrativePrefix => "SI";
        /// <summary>
        /// Builds the validator on first access and returns that same object afterwards, so every
        /// caller shares its cached ledger flag.
        /// </summary>
        public static SalesInvoiceDetailValidator GetInstance
        {
            get
            {
                if (_instance == null)
                {
                    _instance =  new SalesInvoiceDetailValidator();
                }
                return _instance;
            }
        }
    }
}
