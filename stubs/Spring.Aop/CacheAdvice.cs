// Stand-in for Spring.NET (Spring.Aop): Spring.Aspects.Cache, the advice that applies the
// CacheResult and InvalidateCache attributes of Spring.Caching to advised methods.
using System.Collections;
using System.Linq;
using System.Reflection;
using AopAlliance.Intercept;
using Spring.Aop.Support;
using Spring.Caching;
using Spring.Expressions;
using Spring.Objects.Factory;

namespace Spring.Aspects.Cache
{
    /// <summary>Shared by the caching advice: the named caches and the method's parameters as #variables.</summary>
    public abstract partial class BaseCacheAdvice : IObjectFactoryAware
    {
        public IObjectFactory ObjectFactory { protected get; set; }

        protected ICache GetCache(string name) => (ICache)ObjectFactory.GetObject(name);

        protected static IDictionary Variables(IMethodInvocation invocation)
        {
            var variables = new Hashtable(System.StringComparer.OrdinalIgnoreCase);
            ParameterInfo[] parameters = invocation.Method.GetParameters();
            for (int i = 0; i < parameters.Length; i++) variables[parameters[i].Name] = invocation.Arguments[i];
            return variables;
        }

        protected static T[] Attributes<T>(IMethodInvocation invocation) where T : System.Attribute
            => AttributeLookup.Find(typeof(T), invocation.Method, invocation.TargetType, true).Cast<T>().ToArray();

        protected static bool ConditionHolds(string condition, IMethodInvocation invocation, IDictionary variables)
            => string.IsNullOrEmpty(condition) || (bool)Expression.Parse(condition).GetValue(invocation.Target, variables);
    }

    /// <summary>
    /// Returns the value cached under the CacheResult key when there is one; otherwise runs the
    /// method and caches its result (a null result too).
    /// </summary>
    public partial class CacheResultAdvice : BaseCacheAdvice, IMethodInterceptor
    {
        private static readonly object NullValue = new object();

        public object Invoke(IMethodInvocation invocation)
        {
            CacheResultAttribute[] attributes = Attributes<CacheResultAttribute>(invocation);
            if (attributes.Length == 0) return invocation.Proceed();
            IDictionary variables = Variables(invocation);
            CacheResultAttribute first = attributes[0];
            ICache firstCache = GetCache(first.CacheName);
            object key = Expression.Parse(first.Key).GetValue(invocation.Target, variables);
            object cached = key == null ? null : firstCache.Get(key);
            if (cached != null) return cached == NullValue ? null : cached;
            object result = invocation.Proceed();
            foreach (CacheResultAttribute attribute in attributes)
            {
                if (!ConditionHolds(attribute.Condition, invocation, variables)) continue;
                object attributeKey = attribute == first ? key : Expression.Parse(attribute.Key).GetValue(invocation.Target, variables);
                if (attributeKey == null) continue;
                ICache cache = attribute == first ? firstCache : GetCache(attribute.CacheName);
                if (string.IsNullOrEmpty(attribute.TimeToLive)) cache.Insert(attributeKey, result ?? NullValue);
                else cache.Insert(attributeKey, result ?? NullValue, System.TimeSpan.Parse(attribute.TimeToLive));
            }
            return result;
        }
    }

    /// <summary>After the method has run, removes the InvalidateCache keys, or clears the cache when no keys are given.</summary>
    public partial class InvalidateCacheAdvice : BaseCacheAdvice, IMethodInterceptor
    {
        public object Invoke(IMethodInvocation invocation)
        {
            object result = invocation.Proceed();
            InvalidateCacheAttribute[] attributes = Attributes<InvalidateCacheAttribute>(invocation);
            if (attributes.Length == 0) return result;
            IDictionary variables = Variables(invocation);
            foreach (InvalidateCacheAttribute attribute in attributes)
            {
                if (!ConditionHolds(attribute.Condition, invocation, variables)) continue;
                ICache cache = GetCache(attribute.CacheName);
                if (string.IsNullOrEmpty(attribute.Keys))
                {
                    cache.Clear();
                    continue;
                }
                object keys = Expression.Parse(attribute.Keys).GetValue(invocation.Target, variables);
                if (keys is ICollection collection && !(keys is string)) cache.RemoveAll(collection);
                else cache.Remove(keys);
            }
            return result;
        }
    }
}
