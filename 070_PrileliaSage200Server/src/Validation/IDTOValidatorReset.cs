using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base.Interfaces;

namespace Prilelia.Sage200.Server.Validation
{
    /// <summary>
    /// A validator that can be registered with InstancesManager and reset between batches.
    /// </summary>
    public interface IDTOValidatorReset : IDTOValidator, IReset
    {
    }
}
