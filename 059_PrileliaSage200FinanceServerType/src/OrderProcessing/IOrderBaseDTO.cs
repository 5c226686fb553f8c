/*
 * Requires an order DTO to expose a settable DeleteAllMissingLines flag.
 */
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types.OrderProcessing
{
    public interface IOrderBaseDTO
    {
        bool DeleteAllMissingLines{ get; set; }
    }
}
