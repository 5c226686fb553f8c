using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Server.Types.Interfaces;

namespace Prilelia.Sage200.Finance.Server
{
    /// <summary>
    /// Module access checks, with a separate right for changing a customer's Active status.
    /// </summary>
    public interface ITraderModuleAccessCheck : IModuleAccessCheck, IReset
    {
        /// <summary>
        /// Checks if the user can change Active status of the customer
        /// </summary>
        bool CanAmendStatus();
    }
}
