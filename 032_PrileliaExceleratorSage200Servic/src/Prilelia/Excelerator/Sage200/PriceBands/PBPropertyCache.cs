namespace Prilelia.Excelerator.Sage200.PriceBands
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Reflection;
    using Prilelia.Sage200.Finance.Server.Types.PriceBook;
    using Prilelia.DTO.Base.Attributes;

    /// <summary>    /// Property cache for price bands     /// </summary>
    public static class PBPropertyCache
    {
        /// <summary>        /// Used to cache all object properties for quicker lookup later.         /// </summary>
        private static readonly Dictionary<Type, Dictionary<string, PropertyInfo>> _propertyCache = new Dictionary<Type, Dictionary<string, PropertyInfo>>();

        /// <summary>        /// Gets an object's properties.         /// </summary>        /// <param name="obj">The obj.</param>        /// <returns>Properties on the object.</returns>
        public static Dictionary<string, PropertyInfo> GetProperties(object obj)
        {
            return GetProperties(obj.GetType());
        }

        /// <summary>        /// Gets an type's properties.        /// </summary>        /// <param name="t">The type.</param>        /// <returns>Properties on the type.</returns>
        public static Dictionary<string, PropertyInfo> GetProperties(Type t)
        {
            // Lazily fills the cache on first lookup; after that a type not listed in Initialise
            // throws KeyNotFoundException instead of being reflected on demand.
            if (_propertyCache.Count == 0)
            {
                Initialise();
            }

            // The cache is a plain Dictionary with no locking, so the first call may race if made
            // from several threads.
            return _propertyCache[t];
        }

        private static void CacheProperties(Type t)
        {
            if (_propertyCache.ContainsKey(t))
            {
                return;
            }

            // Only public properties marked with DTOFieldAttribute are cached, keyed by exact
            // property name.
            _propertyCache.Add(t, t.GetProperties().Where(p => p.GetCustomAttributes(typeof(DTOFieldAttribute), false).Length > 0).ToDictionary(p => p.Name, p => p));
        }

        /// <summary>
        /// Initialises all cached properties.        /// </summary>
        private static void Initialise()
        {
            // Every DTO type looked up by GetProperties must be listed here, because the cache is
            // filled only once.
            CacheProperties(typeof(PriceBandsDetailDTO));
            CacheProperties(typeof(PriceBandsCustomerDTO));
            CacheProperties(typeof(PriceBandsDTO));
            CacheProperties(typeof(PriceBandsMainDTO));
            CacheProperties(typeof(PriceBandsBaseDTO));
        }

        /// <summary>        /// Finds the value of a price band range or a power apps range        /// </summary>        /// <param name="propName">The property name.</param>        /// <param name="t">The objects type.</param>        /// <returns>PropertyInfo for the related property.</returns>
        public static PropertyInfo GetPropertyInfoForArray(string propName, Type t)
        {
            // For a name such as "MainPriceBand.Name", the part after the first dot is tried first
            // and the whole first segment is the fallback, giving "Name" then "MainPriceBand".
            var nameParts = propName.Split('.');
            PropertyInfo propInfo = null;
            if (nameParts.Length > 1 && GetProperties(t).ContainsKey(nameParts[1]))
            {
                propInfo = GetProperties(t)[nameParts[1]];
            }
            else if (GetProperties(t).ContainsKey(nameParts[0]))
            {
                propInfo = GetProperties(t)[nameParts[0]];
            }

            // Null when neither part matches a cached property, and callers skip the value in that
            // case.
            return propInfo;
        }
    }
}
