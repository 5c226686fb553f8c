/*
 * Splits a list into consecutive chunks of at most splitBy items.
 */
using System.Collections.Generic;
using System.Linq;

namespace Prilelia.API.Common
{
    public static class ListExtensions
    {
        public static List<List<T>> Split<T>(this List<T> sourceList, int splitBy)
        {
            List<List<T>> returnList = new List<List<T>>();

            // dont split?
            if (splitBy == 0)
            {
                returnList.Add(sourceList);
                return returnList;
            }

            // For example, 7 items split by 3 give chunks of 3, 3 and 1. An empty list gives no
            // chunks, and a splitBy of zero returns the original list as the only chunk.
            for (int x = 0; x < sourceList.Count; x += splitBy)
            {
                returnList.Add(sourceList.GetRange(x, System.Math.Min(splitBy, sourceList.Count - x)));
            }

            return returnList;
        }

    }

}
