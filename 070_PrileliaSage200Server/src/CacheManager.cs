using Autofac.Events;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Types;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using System.Runtime.InteropServices;

namespace Prilelia.Sage200.Server
{
    /// <summary>
    /// Holds lookups in three dictionary levels and empties all of them when a CompanyChangedEvent
    /// arrives, so values from one company are never served after a switch.
    /// </summary>
    public class CacheManager : ICacheManager, IHandleEvent<CompanyChangedEvent>
    {

        /// <summary>
        /// Cache name used by the overloads that take no cacheName.
        /// </summary>
        protected virtual string DefaultCache { get; private set; } = "DefaultCache";
        private Dictionary<CacheLevel, Dictionary<string, Dictionary<string, Object>>> _caches;
        private readonly object _cacheLock = new object();
		
        
		/// <summary>
        /// Remove all cached data from the specified cache level
        /// </summary>
        /// <param name="cacheLevel"></param>
        public virtual void Reset(CacheLevel cacheLevel)
        {
            // A level that has never been used has no entry, so there is nothing to clear.
            if (Caches.ContainsKey(cacheLevel))
            {
                Caches[cacheLevel].Clear();
            }
        }

        /// <summary>
        /// Remove all cached data from all cache levels
        /// </summary>
        public void Reset()
        {
            // Dropping the whole dictionary removes every level at once; the Caches getter builds
            // an empty one on next access.
            _caches = null; // New dictionary created on demand
        }

        public bool CacheUsed { get; set; }

        /// <summary>
        /// Dictionary to hold cache data 
        ///     Level 1 is the cache level: request, session, application, json file etc.
        ///     Level 2 is the name of the cache e.g. currency, nominal, tax rate etc.
        ///     Level 3 is the keyed value in the cache for the specific cache e.g. GBP, T1101, T9
        /// </summary>
        private Dictionary<CacheLevel, Dictionary<string, Dictionary<string, object>>> Caches
        {
            get
            {
                if (this._caches == null)
                {
                    this._caches = new Dictionary<CacheLevel, Dictionary<string, Dictionary<string, object>>>();
                }
                return this._caches;
            }
        }

        /// <summary>
        /// Sets isCacheUsed to true when the value came from the cache and to false when getData
        /// had to produce it.
        /// </summary>
        public object GetCacheItem(CacheLevel cacheLevel, string key, Func<string, object> getData, [Optional, DefaultParameterValue(false)] ref bool isCacheUsed)
        {
            return this.GetCacheItem(cacheLevel, this.DefaultCache, key, getData, ref isCacheUsed);
        }        
        /// <summary>
        /// Overload for callers that do not need to know whether the cache was used.
        /// </summary>
        public object GetCacheItem(CacheLevel cacheLevel, string key, Func<string, object> getData)
        {
            var isCacheUsed = false;
            return this.GetCacheItem(cacheLevel, this.DefaultCache, key, getData, ref isCacheUsed);
        }

        /// <summary>
        /// Get a keyed value from a cache with the specifed name and cache level
        /// </summary>
        /// <param name="cacheLevel"></param>
        /// <param name="cacheName"></param>
        /// <param name="key"></param>
        /// <param name="getData"></param>
        public object GetCacheItem(CacheLevel cacheLevel, string cacheName, string key, Func<string, object> getData, [Optional, DefaultParameterValue(false)] ref bool isCacheUsed)
        {
            Dictionary<string, Dictionary<string, object>> cacheTypes;
            // Missing levels and cache names are created on first use, so a call never fails for
            // lack of setup.
            if (!this.Caches.TryGetValue(cacheLevel, out cacheTypes))
            {
                cacheTypes = new Dictionary<string, Dictionary<string, object>>();
                this.Caches.Add(cacheLevel, cacheTypes);
            }

            Dictionary<string, object> cache = null;
            if (!cacheTypes.TryGetValue(cacheName, out cache))
            {
                cache = new Dictionary<string, object>();
                cacheTypes.Add(cacheName, cache);
            }

            object cacheValue = null;
            // Only the key decides whether getData runs; a null returned by getData is stored and
            // counts as a hit on later calls.
            if (!cache.TryGetValue(key, out cacheValue))
            {
                isCacheUsed = false;
                // If getData throws, nothing is added for the key, so the next call tries again.
                cacheValue = getData(key);
                cache.Add(key, cacheValue);
            }
            else
            {
                isCacheUsed = true;
            }

            return cacheValue;
        }
		/// <summary>
        /// Get a keyed value from a cache with the specifed name and cache level
        /// </summary>
        /// <param name="cacheLevel"></param>
        /// <param name="cacheName"></param>
        /// <param name="key"></param>
        /// <param name="getData"></param>
        /// <param name="forceRefresh">Intended to be used to run in background thread to update stale cache</param>
        /// <returns></returns>
        public async Task<object> GetCacheItemWithRefreshOptionAsync(CacheLevel cacheLevel, string cacheName, string key, Func<string, Task<object>> getData, bool forceRefresh)
        {
            Dictionary<string, Dictionary<string, object>> cacheTypes;
            if (!this.Caches.TryGetValue(cacheLevel, out cacheTypes))
            {
                cacheTypes = new Dictionary<string, Dictionary<string, object>>();
                this.Caches.Add(cacheLevel, cacheTypes);
            }

            Dictionary<string, object> cache = null;
            if (!cacheTypes.TryGetValue(cacheName, out cache))
            {
                cache = new Dictionary<string, object>();
                cacheTypes.Add(cacheName, cache);
            }

            object cacheValue;
            // With forceRefresh, getData always runs and its result replaces any cached value;
            // otherwise the cached value is used as in GetCacheItem.
            if (forceRefresh)
            {
                cacheValue = await getData(key);
                lock (_cacheLock)
                {
                    if (cache.ContainsKey(key))
                    {
                        cache[key] = cacheValue;
                    }
                    else
                    {
                        cache.Add(key, cacheValue);
                    }
                }
            }
            else if (!cache.TryGetValue(key, out cacheValue))
            {
                cacheValue = await getData(key);
                lock (_cacheLock)
                {
                    cache[key] = cacheValue;
                }
            }

            return cacheValue;
        }
		
        /// <summary>
        /// Clears every level, not only one, because cached values belong to the previous company.
        /// </summary>
        public void Handle(CompanyChangedEvent @event)
        {
            Reset();
        }
    }
}
