using System;

namespace Prilelia.Excelerator.Cache
{
    /// <summary>
    /// Keys are case-sensitive strings, and null items can be stored.
    /// </summary>
    public interface ICacheProvider
    {
        void Add(string key, Object item);

        bool Contains(string key);

        Object GetIfExists(string key);

        /// <summary>
        /// Clears the cache removing all items
        /// </summary>
        void Clear();
        /// <summary>
        /// Gets a cached value if it exists.  If the cached value does not exist, the callback is executed,
        /// added to the cache and returned.
        /// </summary>
        /// <typeparam name="T">Type of retrieved data that is be be cached</typeparam>
        /// <param name="key">Keyname to store and retrieve the cached value</param>
        /// <param name="retrieveData">Callback that gets the item to cache if it doesn't already exist</param>  
        /// <returns>Cached object of type T</returns> 
        T Fetch<T>(string key, Func<T> retrieveData);

    }

    /// <summary>
    /// Gives each company, keyed by name, its own separate cache.
    /// </summary>
    public interface ICompanyCacheProvider
    {
        ICacheProvider this[string company] { get; }
        void Clear(string company);
        void Remove(string company);

    }
}
