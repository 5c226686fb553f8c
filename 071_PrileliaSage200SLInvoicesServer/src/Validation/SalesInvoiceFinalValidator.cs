/*
 * Binds the generic trading-instrument final validator to the sales invoice header and line DTO
 * types, and adds a lazily created shared instance. SalesInvoiceFinalValidatorGroup resolves it
 * under the key SalesInvoiceFinalValidator.
 */
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.SalesInvoice;


namespace Prilelia.Sage200.SLInvoices.Server.Validation
{
    public class SalesInvoiceFinalValidator : Prilelia.Sage200.Finance.Server.Validation.TradingInstrumentFinalValidator<SalesInvoiceDTO, SalesInvoiceDetailDTO>
    {
        public SalesInvoiceFinalValidator() { }

        public static SalesInvoiceFinalValidator GetInstance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new SalesInvoiceFinalValidator();
                }

                return _instance;
            }
        }
    }
}
