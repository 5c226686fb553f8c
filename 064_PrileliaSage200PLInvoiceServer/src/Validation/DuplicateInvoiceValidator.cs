/*
 * Specializes the ledger duplicate-invoice check for purchase ledger invoices by giving it a
 * PLInvoiceSDAO as its data-access object. It also exposes one lazily created shared instance
 * through GetInstance.
 */
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Validation.Ledger;
namespace Prilelia.Sage200.PLInvoice.Server.Validation
{
    public class DuplicateInvoiceValidator : Finance.Server.Validation.Ledger.DuplicateInvoiceValidator
    {
        private static DuplicateInvoiceValidator _instance = null;

        /// <summary>
        /// Each read of this property builds a new PLInvoiceSDAO, and nothing is cached in this
        /// class.
        /// </summary>
        override protected Finance.Server.LedgerInvoice.LedgerInvoiceSDAO LedgerInvoiceSDAO
        {
            get
            {
                return new Finance.Server.LedgerInvoice.PLInvoiceSDAO();
            }
        }

        public static DuplicateInvoiceValidator GetInstance
        {
            get
            {
                // The shared instance is created only on the first read.
                if (_instance == null)
                {
                    _instance = new DuplicateInvoiceValidator();
                }
                return _instance;
            }
        }
    }

}
