/*
 * Adds two resets, one of range status and one of metadata, to the read-only range group status
 * cache.
 */
using Prilelia.Excelerator.Types.Ranges;

namespace Prilelia.Excelerator.Types.Interfaces
{
    public interface IRangeGroupStatusCache : IReadonlyRangeGroupStatusCache
    {
        void ResetRangeStatus();
        void ResetMetaData();
    }
}
