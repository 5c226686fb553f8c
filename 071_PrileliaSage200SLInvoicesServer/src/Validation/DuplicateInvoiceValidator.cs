/*
 * Gives the sales ledger its own subclass of the finance ledger duplicate-invoice check, adding
 * only a lazily created shared instance.
 */
using Prilelia.Sage200.Server;


namespace Prilelia.Sage200.SLInvoices.Server.Validation
{
    public class DuplicateInvoiceValidator : Prilelia.Sage200.Finance.Server.Validation.Ledger.DuplicateInvoiceValidator
    {
        public DuplicateInvoiceValidator() { }

        /// <summary>
        /// Creates the instance on first read and returns the same one after that, because nothing
        /// in this class clears it.
        /// </summary>
        public static DuplicateInvoiceValidator GetInstance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new DuplicateInvoiceValidator();
                }

                return _instance;
            }
        }
    }
}
