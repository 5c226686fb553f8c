/*
 * Sales ledger form of the duplicate invoice check. It keeps the base validator's logic and only
 * swaps in the sales invoice data access object, so duplicate lookups run against posted sales
 * ledger entries.
 */
using Prilelia.Sage200.Finance.Server.LedgerInvoice;
using Prilelia.Sage200.Server;
using InvoiceValidator = Prilelia.Sage200.Finance.Server.Validation.Ledger;

namespace Prilelia.Sage200.SLInvoices.Server.Validation
{
    public class DuplicateInvoiceValidator : InvoiceValidator.DuplicateInoviceValidator
    {
        private static DuplicateInvoiceValidator _instance;

        public DuplicateInvoiceValidator() { }
        /// <summary>
        /// Fetched from InstancesManager under the key "ISalesInvoiceSDAO" on every read instead of
        /// being stored in a field.
        /// </summary>
        protected override LedgerInvoiceSDAO LedgerInvoiceSDAO
        {
            get { return InstancesManager.Resolve<SalesInvoiceSDAO>("ISalesInvoiceSDAO"); }
        }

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
