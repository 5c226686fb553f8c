using System.Collections.Concurrent;
using System.ComponentModel;

namespace Prilelia.Wpf.Core
{
    /// <summary>
    /// One PropertyChangedEventArgs per property name, shared by every view model.
    /// </summary>
    public sealed class PropertyChangedEventArgsCache
    {
        private readonly ConcurrentDictionary<string, PropertyChangedEventArgs> _cache =
            new ConcurrentDictionary<string, PropertyChangedEventArgs>();

        private PropertyChangedEventArgsCache()
        {
        }

        public static PropertyChangedEventArgsCache Instance { get; } = new PropertyChangedEventArgsCache();

        /// <summary>
        /// A null name (all properties changed) is not cached and gives fresh arguments.
        /// </summary>
        public PropertyChangedEventArgs Get(string propertyName)
        {
            if (propertyName == null)
            {
                return new PropertyChangedEventArgs(null);
            }
            return _cache.GetOrAdd(propertyName, name => new PropertyChangedEventArgs(name));
        }
    }
}
