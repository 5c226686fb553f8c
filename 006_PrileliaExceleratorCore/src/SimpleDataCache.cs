/*
 * Holds one value of type T in memory. ClearCache resets it to default(T), which is null for
 * reference types.
 */
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Core
{
    public abstract class SimpleDataCache<T> : ISimpleCache<T>
    {
        protected T _data;

        public T GetData()
        {
            return _data;
        }

        public void SetData(T newData)
        {
            _data = newData;
        }

        public void ClearCache()
        {
            _data = default(T);
        }
    }
}
