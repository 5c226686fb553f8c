/*
 * Supplies successive string values and also carries the IReset contract.
 */
namespace Prilelia.Sage200.Finance.Server.Types
{
    using Prilelia.DTO.Base.Interfaces;

    public interface INextValueProvider : IReset
    {
        string GetNextValue();
    }
}
