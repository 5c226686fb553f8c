/*
 * A holder for one value of type T, with get, set and clear.
 */
namespace Prilelia.Excelerator.Types.Interfaces
{
    public interface ISimpleCache<T>
    {
        T GetData();

        void SetData(T excelMetaData);

        void ClearCache();
    }
}
