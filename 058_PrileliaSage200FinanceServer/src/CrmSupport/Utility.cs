/*
 * Extension methods that parse CRM field text into integers and dates, returning null or a default
 * instead of throwing when the text does not parse.
 */
namespace Prilelia.Sage200.Finance.Server.CrmSupport
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    public static class Utility
    {
        public static int? ConvertToInteger(this string value)
        {
            if (int.TryParse(value, out int returnValue))
            {
                return returnValue;
            }

            return null;
        }

        /// <summary>
        /// A parsed value found in ignoreList also gives null, e.g. "0" with { 0 } gives null and
        /// "12" gives 12.
        /// </summary>
        public static int? ConverToInteger(this string value, IEnumerable<int> ignoreList)
        {
            if (int.TryParse(value, out int returnValue)
                && !ignoreList.Contains(returnValue))
            {
                return returnValue;
            }

            return null;
        }

        /// <summary>
        /// Unlike the other integer parsers, this one never returns null: text that does not parse
        /// gives defaultValue.
        /// </summary>
        public static int ConverToInteger(this string value, int defaultValue)
        {
            if (int.TryParse(value, out int returnValue))
            {
                return returnValue;
            }

            return defaultValue;
        }

        public static DateTime? ConverToDate(this string value)
        {
            // Parsing uses DateTime.TryParse with the current culture's formats.
            if (DateTime.TryParse(value, out DateTime returnValue))
            {
                return returnValue;
            }

            return null;
        }
    }
}
