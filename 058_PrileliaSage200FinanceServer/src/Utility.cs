/*
 * Turns enum types into lists of EnumItemDTO for browse lists and for converting between labels,
 * member names and numeric values. GetEnumData builds and caches each list under a lock. The other
 * methods call their EnumFilterArg factory on every call and search the cached list.
 */
using System.Linq;
using Prilelia.DTO.Base;
using Microsoft.VisualBasic.CompilerServices;
using Sage.Common.Helper;
using System;
using System.Collections.Generic;

namespace Prilelia.Sage200.Finance.Server
{
    public static class Utility
    {
        /// <summary>
        /// Results are cached per Source type for the process lifetime. Later calls with the same
        /// Source get the first list regardless of their other arguments. A plain Dictionary is
        /// used, guarded by a lock on itself.
        /// </summary>
        private static Dictionary<Type, List<EnumItemDTO>> _enumValues = new Dictionary<Type, List<EnumItemDTO>>();

        public static IEnumerable<EnumItemDTO> GetEnumData(EnumFilterArg arg)
        {
            List<EnumItemDTO> enumData = null;

            var type = arg.Source;

            lock (_enumValues)
            {
            // The list is built only on a cache miss and is added while the lock is still held, so
            // one Source never gets two entries.
            if (!_enumValues.TryGetValue(type, out enumData))
            {
                //strip descriptions from enums
                var toBeReplaced = arg.ItemsToReplace == null || arg.ItemsToReplace.Count() == 0 ? new List<string>() : arg.ItemsToReplace.OrderBy(p => p.Length).Reverse().ToList();
                // Fragments are removed longest first: with ItemsToReplace {"Type", "TypeCode"},
                // the label "TypeCodeA" loses "TypeCode" and becomes "A" rather than "CodeA".
                enumData = new List<EnumItemDTO>();

                foreach (var e in Enum.GetValues(arg.EnumType))
                {
                    var name = Enum.GetName(arg.EnumType, e);
                    // The description comes from EnumHelper and becomes the DTO's name and
                    // Description even when the code label is taken from the member name.
                    var description = EnumHelper.EnumToText(e);

                    var displayLabel = arg.UseDescription ? description : name;
                    foreach (var s in toBeReplaced)
                        if (displayLabel.Contains(s))
                            displayLabel = displayLabel.Replace(s, string.Empty);

                    // The stripped label becomes CodeAndNameDTO.Code, which is what GetEnumValue
                    // matches and GetEnumText returns.
                    enumData.Add(new EnumItemDTO {CodeAndNameDTO = new CodeAndNameDTO(displayLabel, description), EnumName = name, EnumValue = Conversions.ToInteger(e), Description = description});
                }

                _enumValues.Add(type, enumData);
            }
            }

            return enumData;
        }

        public static IEnumerable<EnumItemDTO> GetEnumData(Func<EnumFilterArg> argHandler)
        {
            return GetEnumData(argHandler());
        }

        public static List<CodeAndNameDTO> GetEnumForBrowse(Func<EnumFilterArg> argHandler)
        {
            return GetEnumData(argHandler()).Select(e => e.CodeAndNameDTO).ToList();
        }

        /// <summary>
        /// Matches the stripped code label ignoring case; on a miss it sets value to -1 and returns
        /// false.
        /// </summary>
        public static bool GetEnumValue(Func<EnumFilterArg> argHandler, string name, ref int value)
        {
            var enumValue = GetEnumData(argHandler()).FirstOrDefault(e => e.CodeAndNameDTO.Code.Equals(name, StringComparison.InvariantCultureIgnoreCase));

            if (enumValue != null)
                value = enumValue.EnumValue;
            else
                value = -1;

            return enumValue != null;
        }

        /// <summary>
        /// Returns the code label for a numeric value, or an empty string when no item has that
        /// value.
        /// </summary>
        public static string GetEnumText(Func<EnumFilterArg> argHandler, int actualValue)
        {
            var enumValue = GetEnumData(argHandler()).FirstOrDefault(e => e.EnumValue == actualValue);

            if (enumValue == null)
                return string.Empty;

            return enumValue.CodeAndNameDTO.Code;
        }

        /// <summary>
        /// Matches by member name, treating null as an empty string on both sides, and returns the
        /// code label or an empty string.
        /// </summary>
        public static string GetEnumText(Func<EnumFilterArg> argHandler, string actualValue)
        {
            var enumValue = GetEnumData(argHandler()).FirstOrDefault(e => (e.EnumName ?? "") == (actualValue ?? ""));

            if (enumValue == null)
                return string.Empty;

            return enumValue.CodeAndNameDTO.Code;
        }
    }
}
