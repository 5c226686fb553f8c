using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Sage200.Server.Validation;

// ReSharper disable once CheckNamespace
namespace Prilelia.Sage200.Customers.Server.Validation
{
    /// <summary>
    /// Runs last: marks the customer dirty when the Sage account or its address, credit details or
    /// contacts were changed by the validators before it, so only changed accounts are saved. It
    /// never fails.
    /// </summary>
    public class CustomerChangeValidator : DTOValidatorBase<CustomerDTO>
    {
        protected override bool InternalValidate(CustomerDTO objectToValidate)
        {
            var customer = (Sage.Accounting.TradeLedger.Trader)objectToValidate.SageObject;
            objectToValidate.IsDirty = objectToValidate.IsDirty || customer.IsNew || customer.IsDirty || customer.MainAddress.IsDirty ||
                                       customer.CreditInfo.IsDirty || customer.TraderContacts.IsDirty;
            return true;
        }
    }
}
