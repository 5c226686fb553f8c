/*
 * Extends the shared credit-terms validation with the customer's finance charge. The finance
 * charge value is appended to the message parameters, then the base checks run. A supplied finance
 * charge is then looked up through the customer DAO. An unknown one adds an error and fails
 * validation; a known one with a different code is assigned to the Sage customer.
 */
using System;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Sage200.Finance.Server.Validation.Trader;
using Prilelia.Sage200.Server.Types.Interfaces;

// ReSharper disable once CheckNamespace
namespace Prilelia.Sage200.Customers.Server.Validation
{
    public class CustomerCreditTermsValidator : CreditTermsValidator
    {
        private readonly ICustomerDAO _customerDAO;

        public CustomerCreditTermsValidator(ICustomerDAO customerDAO,
            ISageVersionProvider sageVersionProvider)
            : base(sageVersionProvider)
        {
            // A null DAO is rejected at construction rather than at first validation.
            _customerDAO = customerDAO ?? throw new ArgumentNullException("customerDAO");
        }

        protected override bool InternalValidate(TraderDTO objectToValidate)
        {
            CustomerDTO customerDTO = (CustomerDTO)objectToValidate;
            MessageParameters = GetMessages(objectToValidate);

            // Appended whether or not a finance charge was supplied.
            MessageParameters.Add(customerDTO.FinanceCharges.ToString());

            // The base result is kept and can only be turned false below, so the method succeeds
            // only when both the base checks and the finance charge check pass.
            bool valid = base.InternalValidate(objectToValidate);

            Sage.Accounting.SalesLedger.Customer customer =
                (Sage.Accounting.SalesLedger.Customer)objectToValidate.SageObject;

            // Finance Charge Validation
            if (customerDTO.FinanceCharges.HasValue)
            {
                Sage.Accounting.SalesLedger.FinanceCharge fc =
                    _customerDAO.FindFinanceCharge(customerDTO.FinanceCharges.Value);

                if (fc == null)
                {
                    AddMessage("CreditTermsValidator.InvalidFinanceCharge");
                    valid = false;
                }
                else if (customer.FinanceCharge.Code != fc.Code)
                {
                    customer.FinanceCharge = fc;
                }
            }

            return valid;
        }
    }
}
