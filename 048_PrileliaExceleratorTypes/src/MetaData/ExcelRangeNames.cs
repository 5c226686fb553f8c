using System;
using Prilelia.Excelerator.Types.Exceptions;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;

namespace Prilelia.Excelerator.Types.Metadata
{
    /// <summary>
    /// Builds sheet-scoped range names of the form "&lt;corrected sheet&gt;__&lt;name&gt;". For
    /// example, sheet "Q1 Data" and range "Amount" give "Q1_Data__Amount".
    /// </summary>
    public class ExcelRangeNames : IRangeNames
    {
        private Func<string> _spreadsheetNameFunc;

        /// <summary>
        /// UseSheetRangeNames is a separate property; only this one decides whether the prefix is
        /// added.
        /// </summary>
        public bool UsingSheetRangeNames { get; set; } = true;

        public ExcelRangeNames(Func<string> spreadsheetNameFunc)
        {
            // The sheet name is read through the delegate on every call, so renaming the sheet
            // changes later names.
            _spreadsheetNameFunc = spreadsheetNameFunc ?? throw new ArgumentNullException(nameof(spreadsheetNameFunc));
        }

        public bool UseSheetRangeNames { get; set; }

        public string FullRangeName(ExcelMetaDataField exMeta)
        {
            return this.FullRangeName(exMeta.RangeName);
        }

        public string FullRangeName(string partialName)
        {
            if (!this.UsingSheetRangeNames) return partialName;

            return RangeNameMultiTab(this._spreadsheetNameFunc(), partialName);
        }
        
        /// <summary>
        /// Return the range name given a full name and sheet name
        /// </summary>
        public static string RangeNameMultiTab(string thisSheetName, string rngName)
        {
            return MultiTabSheetPrefix(thisSheetName) + rngName;
        }

        /// <summary>
        /// Return the range name given just a sheet name
        /// </summary>
        public static string MultiTabSheetPrefix(string thisSheetName)
        {
            return CorrectedSheetName(thisSheetName) + "__";
        }

        /// <summary>
        /// Returns the corrected sheet name (i.e. replaces spaces and other things with appropriate characters).
        /// </summary>
        /// <returns></returns>
        public static string CorrectedSheetName(string thisSheetName)
        {
            //first replace any spaces with underscores
            var pName = thisSheetName.Replace(" ", "_");

            pName = pName.Replace("-", "_");

            pName = pName.Replace("&", "_");

            //then replace the first character if it's a number
            var firstLetter = pName.Substring(0, 1);
            // A leading digit gets an underscore in front of it, since a defined name may not
            // start with a digit.
            if ((string.CompareOrdinal(firstLetter, "0") >= 0) & (string.CompareOrdinal(firstLetter, "9") <= 0))
            {
                pName = "_" + pName;
            }
            return pName;
        }
    }
}
