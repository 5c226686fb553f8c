/*
 * Binds the generic TradingInstrumentFinalValidator to the sales invoice header and detail DTO
 * types. It adds no logic of its own beyond a lazily created shared instance.
 */
using Prilelia.Sage200.Finance.Server.Types.SalesInvoice;
using Prilelia.Sage200.Finance.Server.Validation;

namespace Prilelia.Sage200.SLInvoices.Server.Validation
{
    public class SalesInvoiceFinalValidator : TradingInstrumentFinalValidator<SalesInvoiceDTO, SalesInvoiceDetailDTO>
    {
        private static SalesInvoiceFinalValidator _instance;

        public SalesInvoiceFinalValidator() { }

        /// <summary>
        /// Builds the instance on first read. The public constructor still lets other code create
        /// separate instances.
        /// </summary>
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
