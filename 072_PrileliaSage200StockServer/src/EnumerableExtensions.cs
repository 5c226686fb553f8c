using System.Collections.Generic;

namespace Prilelia.Sage200.Stock.Server
{
    public static class EnumerableExtensions
    {
        /// <summary>
        /// A sequence holding the one item, e.g. a Sage error text as a message parameter list.
        /// </summary>
        public static IEnumerable<T> Yield<T>(this T item)
        {
            yield return item;
        }
    }
}
