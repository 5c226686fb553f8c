/*
 * Keeps cached objects in an in-memory dictionary keyed by string. Fetch returns a stored value
 * or, for a key not yet present, calls the supplied callback once and stores its result, even
 * null, under that key.
 */
using System;
using System.Collections.Generic;
using Microsoft.VisualBasic.CompilerServices;

namespace Prilelia.Excelerator.Cache
{
    public class BasicCacheProvider : ICacheProvider
    {
        private Dictionary<string, Object> _cacheDictionary = new Dictionary<string, object>();

        public void Add(string key, Object item)
        {
            // Dictionary.Add throws on a duplicate key, so callers must check Contains first;
            // Fetch does this.
            _cacheDictionary.Add(key, item);
        }

        public void Clear()
        {
            _cacheDictionary.Clear();
        }

        public bool Contains(string key)
        {
            return _cacheDictionary.ContainsKey(key);
        }

        public Object GetIfExists(string key)
        {
            if (!Contains(key))
            {
                return null;
            }
            return _cacheDictionary[key];
        }

        public T Fetch<T>(string key, Func<T> retrieveData)
        {
            var retrieved = GetIfExists(key);
            // GetIfExists returns null both for a missing key and for a stored null, so Contains
            // tells them apart; a cached null is returned without calling retrieveData again.
            if (retrieved == null && !Contains(key))
            {
                retrieved = retrieveData.Invoke();
                Add(key, retrieved);
            }
            // Conversions.ToGenericParameter converts the stored object to T; a stored null comes
            // back as T's default value.
            return Conversions.ToGenericParameter<T>(retrieved);
        }
    }
}
