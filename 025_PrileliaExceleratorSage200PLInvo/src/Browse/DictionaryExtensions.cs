using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.PLInvoice.Browse
{
    internal static class DictionaryExtensions
    {
        /// <summary>
        /// Adds every entry of the other dictionary (a key already present throws) and returns
        /// this one.
        /// </summary>
        public static Dictionary<TKey, TValue> CopyAll<TKey, TValue>(this Dictionary<TKey, TValue> dictionary, Dictionary<TKey, TValue> other)
        {
            foreach (var entry in other) dictionary.Add(entry.Key, entry.Value);
            return dictionary;
        }
    }
}
