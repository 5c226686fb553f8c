/*
 * Validates sales invoice DTOs for the sales ledger. It creates a credit-note or invoice
 * instrument from the document type and sets its trader from the customer found by account
 * reference; an unknown account adds a message and fails the step. Customer lookups go through an
 * ICustomerSDAO resolved from InstancesManager on first use. One shared instance is exposed
 * through GetInstance.
 */
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.Validation;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.SalesInvoice;
using Prilelia.Sage200.Server;
using Sage.Accounting.TradeLedger;
using Sage.Accounting.SalesLedger;

namespace Prilelia.Sage200.SLInvoices.Server.Validation
{
    public partial class SalesInvoiceValidator : TradingInstrumentValidator<SalesInvoiceDTO>
    {
        /// <summary>
        /// Fixes the module type to the sales ledger for the base validator.
        /// </summary>
        public SalesInvoiceValidator()
            : base (ModuleType.SalesLedger)
        {

        }
        /// <summary>
        /// Resolved once from InstancesManager and then cached, so it needs the "ICustomerSDAO"
        /// registration made by the server API before first use.
        /// </summary>
        public ICustomerSDAO CustomerSDAO
        {
            get
            {
                if (_customerSDAO == null)
                    _customerSDAO = InstancesManager.Resolve<ICustomerSDAO>("ICustomerSDAO");
                return _customerSDAO;
            }
            set
            {
                _customerSDAO = value;
            }
        }


        /// <summary>
        /// Only DocumentType.CreditNote yields a credit note instrument; every other document type
        /// yields a sales invoice instrument.
        /// </summary>
        protected override TradingNotificationInstrument CreateInstrument(DocumentType documentType)
        {
            TradingNotificationInstrument result = 
                documentType == DocumentType.CreditNote ?
                ((TradingNotificationInstrument)SalesCreditNoteInstrumentFactory.Factory.CreateNew()) : ((TradingNotificationInstrument)SalesInvoiceInstrumentFactory.Factory.CreateNew());

            return result;
        }

        /// <summary>
        /// Returns false and records "InvalidAccountReference" when the account reference matches
        /// no customer. Otherwise it assigns the customer as trader, disposes the fetched customer
        /// and returns true.
        /// </summary>
        protected override bool SetTrader(LedgerDTO objectToValidate, TradingNotificationInstrument tradingNotificationInstrument)
        {
            bool result;

            Customer customer = CustomerSDAO.GetCustomerData(objectToValidate.AccountReference);
            if (customer == null)
            {
                AddMessage("InvalidAccountReference");
                result = false;
            }
            else
            {
                tradingNotificationInstrument.Trader = customer;
                customer.Dispose();
                result = true;
            }
            return result;
        }

        /// <summary>
        /// The instance is created on the first read and then reused, so its cached CustomerSDAO is
        /// shared by all callers.
        /// </summary>
        public static SalesInvoiceValidator GetInstance
        {
            get
            {
                if(_instance == null)
                {
                    _instance = new SalesInvoiceValidator();
                }
                return _instance;
            }
        }
    }
}
