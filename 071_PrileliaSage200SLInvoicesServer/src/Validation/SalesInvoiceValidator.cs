/*
 * Sales version of the generic trading instrument validator, built for the Sales module type.
 * CreateInstrument picks a credit note or invoice instrument from the document type. SetTrader
 * looks up the customer named by the DTO's account reference and attaches it to the instrument. A
 * null customer DAO is rejected at construction.
 */
using Sage.Accounting.TradeLedger;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Validation;
using Prilelia.Sage200.Server.Types;
using System;
using Sage.Accounting.SalesLedger;
using Sage.Common.DataAccess;

namespace Prilelia.Sage200.SLInvoices.Server.Validation
{
    public class SalesInvoiceValidator : TradingInstrumentValidator<Finance.Server.Types.SalesInvoice.SalesInvoiceDTO>
    {
        private readonly ICustomerDAO _customerDAO;

        public SalesInvoiceValidator(IValidatorServiceAggregate validatorServiceAggregate, ICustomerDAO customerDAO)
            : base(validatorServiceAggregate, ModuleTypeEnum.Sales)
        {
            _customerDAO = customerDAO ?? throw new ArgumentNullException(nameof(customerDAO));
        }

        protected override Sage.Accounting.TradeLedger.TradingNotificationInstrument CreateInstrument(InvoiceDocumentTypeEnum documentType)
        {
            // Only CreditNote gives a credit note instrument; every other document type falls
            // through to a sales invoice instrument.
            if (documentType == InvoiceDocumentTypeEnum.CreditNote)
            {
                return Sage.Accounting.SalesLedger.SalesCreditNoteInstrumentFactory.Factory.CreateNew();
            }
            else
            {
                return Sage.Accounting.SalesLedger.SalesInvoiceInstrumentFactory.Factory.CreateNew();                
            }
        }

        protected override Boolean SetTrader(LedgerDTO objectToValidate, TradingNotificationInstrument tradingNotificationInstrument)
        {
            Customer c = _customerDAO.GetCustomerData(objectToValidate.AccountReference);
            // An unknown account reference records an InvalidAccountReference message against the
            // AccountReference property and returns false instead of throwing.
            if (c == null)
            {
                AddMessage("InvalidAccountReference", objectToValidate.AccountReference, x => x.AccountReference);
                return false;
            }
            else
            {
                tradingNotificationInstrument.Trader = c;
                c.Dispose();
                return true;
            }
        }


    }
}
