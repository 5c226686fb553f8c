/*
 * Read-only access to cached range group status; IRangeGroupStatusCache adds the resets.
 */
using Prilelia.Excelerator.Types.Ranges;

namespace Prilelia.Excelerator.Types.Interfaces
{
    public interface IReadonlyRangeGroupStatusCache
    {
        RangeGroupStatusDTO GetData();
    }
}
