using Prilelia.API.Common.Validation;

namespace Prilelia.Sage200.Finance.Server.Validation.POP.Order
{
    /// <summary>
    /// The purchase order validator that PurchaseOrderValidatorGroupBase runs on each order.
    /// </summary>
    public interface IPurchaseOrderValidatorBase : IDTOValidator
    {
    }
}
