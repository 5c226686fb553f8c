using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Sage200.Server.Validation;

// ReSharper disable once CheckNamespace
namespace Prilelia.Sage200.Customers.Server.Validation
{
    /// <summary>
    /// This has no rules of its own; it exists so the required group has a type that can be
    /// resolved for this slot.
    /// </summary>
    public class CustomerChangeValidator : DTOValidatorBase<CustomerDTO>
    {
    }
}
