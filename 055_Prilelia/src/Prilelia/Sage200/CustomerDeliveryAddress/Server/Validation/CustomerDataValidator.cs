/*
 * Rejects a delivery-address DTO whose AccountReference does not resolve to a customer through the
 * injected ICustomerDAO, and otherwise stores the found customer on the DTO's SageObject.
 * MissingItemsValidator later filters stored addresses by SageObject, so it relies on this
 * validator having succeeded first.
 */
using Prilelia.Sage200.Server.Validation;
using Prilelia.Sage200.Finance.Server.Types.CustomerDeliveryAddress;
using Prilelia.API.Types;
using Prilelia.Sage200.Finance.Server.SalesLedger;

namespace Prilelia.Sage200.CustomerDeliveryAddress.Server.Validation
{
    public class CustomerDataValidator : DTOValidatorBase<CustomerDeliveryAddressDTO>
    {

        private ICustomerDAO _customerDAO;

        public CustomerDataValidator(ICustomerDAO customerDAO)
        {
            Ensure.IsNotNull(nameof(customerDAO), customerDAO);
            this._customerDAO = customerDAO;

        }

        /// <summary>
        /// internal validation pass, to be overridden wherever needed
        /// </summary>
        /// <param name="objectToValidate"></param>
        /// <returns></returns>
        protected override bool InternalValidate(CustomerDeliveryAddressDTO objectToValidate)
        {

            var customer = this._customerDAO.GetCustomerData(objectToValidate.AccountReference);
            if (customer == null)
            {
                // The message receives the reference and the account name, in that order, as its
                // arguments.
                AddMessage("CustomerDataValidator.InvalidAccount", new[] { objectToValidate.AccountReference, objectToValidate.AccountName });
                return false;
            }

            // This side effect on the DTO is the validator's only output besides its result.
            objectToValidate.SageObject = customer;

            return true;
        }

    }
}
