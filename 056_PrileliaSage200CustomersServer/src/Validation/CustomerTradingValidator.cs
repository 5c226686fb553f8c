/*
 * Adds customer-only trading fields on top of TradingValidator: after the base checks, it copies
 * the SOP tax-code default flag and the DUNS code from the DTO onto the Sage customer, rejecting a
 * malformed DUNS code with a message.
 */
using System;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Sage200.Finance.Server.Validation.Trader;
using Prilelia.Sage200.Server.Types;
using Prilelia.DTO.Base;

namespace Prilelia.Sage200.Customers.Server.Validation
{
    public class CustomerTradingValidator : TradingValidator
    {
        public CustomerTradingValidator(INominalAccountSDAO nominalAccountSDAO)
            : base(nominalAccountSDAO)
        {
        }

        protected override bool InternalValidate(TraderDTO objectToValidate)
        {
            // The base result is kept and can only be turned false below, yet the customer fields
            // are still copied when the base checks have already failed.
            var valid = base.InternalValidate(objectToValidate);

            // Both casts assume a customer DTO wrapping a Sage customer; anything else throws
            // InvalidCastException.
            var customer = (Sage.Accounting.SalesLedger.Customer)objectToValidate.SageObject;
            var customerDTO = (CustomerDTO)objectToValidate;
            if (customerDTO.UsetaxcodeasSOPdefault.HasValue)
            {
                if (customer.UseTaxCodeAsDefault != customerDTO.UsetaxcodeasSOPdefault.Value)
                {
                    customer.UseTaxCodeAsDefault = customerDTO.UsetaxcodeasSOPdefault.Value;
                }
            }
            if (customerDTO.DUNSCode != null)
            {
                // Accepted values are blank, which clears the code, or exactly nine numeric
                // characters. "123456789" is stored, "12345678" is rejected, and "   " becomes ""
                // after TrimEnd.
                if (string.IsNullOrWhiteSpace(customerDTO.DUNSCode.Trim()) || (customerDTO.DUNSCode.IsNumeric() && (customerDTO.DUNSCode.Length == 9)))
                {
                    customer.DUNSCode = customerDTO.DUNSCode.TrimEnd();
                }
                else
                {
                    AddMessage("InvalidDUNSCode", customerDTO.DUNSCode);
                    valid = false;
                }
            }
            return valid;
        }
    }
}
