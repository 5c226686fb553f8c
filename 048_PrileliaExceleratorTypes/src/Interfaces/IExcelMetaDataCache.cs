/*
 * Adds clearing to the read-only metadata cache, so code given only IReadonlyExcelMetaDataCache
 * can read the cache but not reset it.
 */
namespace Prilelia.Excelerator.Types.Interfaces
{
    public interface IExcelMetaDataCache : IReadonlyExcelMetaDataCache
    {
        void ClearCache();
    }
}
