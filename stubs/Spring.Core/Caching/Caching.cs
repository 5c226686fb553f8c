// Stand-in for Spring.NET (Spring.Core): Spring.Caching, the caches that configuration defines and
// the attributes that mark cached and cache-clearing methods (applied by the caching advice in
// Spring.Aop).
using System;
using System.Collections;
using System.Collections.Generic;

namespace Spring.Caching
{
    public partial interface ICache
    {
        int Count { get; }
        ICollection Keys { get; }
        object Get(object key);
        void Insert(object key, object value);
        void Insert(object key, object value, TimeSpan timeToLive);
        void Remove(object key);
        void RemoveAll(ICollection keys);
        void Clear();
    }

    public abstract partial class AbstractCache : ICache
    {
        /// <summary>Used by Insert(key, value); zero means items don't expire.</summary>
        public TimeSpan TimeToLive { get; set; }

        public abstract int Count { get; }
        public abstract ICollection Keys { get; }
        public abstract object Get(object key);
        public abstract void Remove(object key);

        public void Insert(object key, object value) => Insert(key, value, TimeToLive);

        public void Insert(object key, object value, TimeSpan timeToLive)
        {
            if (key == null) throw new ArgumentNullException(nameof(key));
            DoInsert(key, value, timeToLive);
        }

        protected abstract void DoInsert(object key, object value, TimeSpan timeToLive);

        public void RemoveAll(ICollection keys)
        {
            foreach (object key in keys) Remove(key);
        }

        public virtual void Clear() => RemoveAll(new ArrayList(Keys));
    }

    /// <summary>An in-memory cache whose items stay until removed.</summary>
    public partial class NonExpiringCache : AbstractCache
    {
        private readonly Dictionary<object, object> _items = new Dictionary<object, object>();

        public override int Count { get { lock (_items) return _items.Count; } }

        public override ICollection Keys { get { lock (_items) return new List<object>(_items.Keys); } }

        public override object Get(object key)
        {
            if (key == null) return null;
            lock (_items) return _items.TryGetValue(key, out object value) ? value : null;
        }

        public override void Remove(object key)
        {
            if (key == null) return;
            lock (_items) _items.Remove(key);
        }

        protected override void DoInsert(object key, object value, TimeSpan timeToLive)
        {
            lock (_items) _items[key] = value;
        }

        public override void Clear()
        {
            lock (_items) _items.Clear();
        }
    }

    /// <summary>
    /// The method's result is kept in the named cache under the key expression, evaluated with the
    /// method's parameters as #variables; a later call with the same key returns the kept value.
    /// </summary>
    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public partial class CacheResultAttribute : Attribute
    {
        public CacheResultAttribute() { }

        public CacheResultAttribute(string cacheName, string key)
        {
            CacheName = cacheName;
            Key = key;
        }

        public string CacheName { get; set; }
        public string Key { get; set; }
        /// <summary>When set, an expression that must give true for the result to be cached.</summary>
        public string Condition { get; set; }
        public string TimeToLive { get; set; }
    }

    /// <summary>After the method runs, removes the Keys expression's key(s) from the named cache, or clears it when no keys are given.</summary>
    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public partial class InvalidateCacheAttribute : Attribute
    {
        public InvalidateCacheAttribute() { }
        public InvalidateCacheAttribute(string cacheName) { CacheName = cacheName; }

        public string CacheName { get; set; }
        public string Keys { get; set; }
        public string Condition { get; set; }
    }
}
