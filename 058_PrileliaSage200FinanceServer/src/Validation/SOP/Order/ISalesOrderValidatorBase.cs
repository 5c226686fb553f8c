using Prilelia.API.Common.Validation;

namespace Prilelia.Sage200.Finance.Server.Validation.SOP.Order
{
    /// <summary>
    /// The sales order validator that the SOP validator groups resolve by this type.
    /// </summary>
    public interface ISalesOrderValidatorBase : IDTOValidator
    {
    }
}
