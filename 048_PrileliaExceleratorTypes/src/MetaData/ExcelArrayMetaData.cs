using System.Collections.Generic;
using Prilelia.Excelerator.Exceptions;
using Prilelia.Excelerator.Types.Exceptions;

namespace Prilelia.Excelerator.Types.MetaData
{

    /// <summary>
    /// Contains information about creation of Default transaction sets (a sublist).
    /// </summary>
    public class ExcelArrayMetaData
    {
        /// <summary>
        /// Internal so that code in the same assembly can assign or share it; otherwise it is
        /// created on first access.
        /// </summary>
        internal ExcelBasicMetaDataList _excelBasicMetaDataList;
        internal Dictionary<int, ExcelBasicMetaDataField> _excelRowMetaDataList;

        /// <summary>
        /// The name of the Sub List
        /// </summary>
        public string Key { get; set; }
        /// <summary>
        /// The default length of the array i.e. the number of members to create by default
        /// </summary>
        public int ArrayLength { get; set; }
        /// <summary>
        /// The sublistm group name (if necessary) that the array is associated with
        /// </summary>
        public string SubGroup { get; set; }

        /// <summary>
        /// Importnat list of ExcelBasicMetaData (i.e. of a transaction)
        /// </summary>
        public ExcelBasicMetaDataList ExcelBasicMetaDataList
        {
            get
            {
                if (_excelBasicMetaDataList == null)
                {
                    _excelBasicMetaDataList = new ExcelBasicMetaDataList();
                }

                return _excelBasicMetaDataList;
            }
        }

        /// <summary>
        /// Not used or relevant in Excelerator (for now)
        /// </summary>
        public Dictionary<int, ExcelBasicMetaDataField> ExcelRowMetaDataList
        {
            // Keyed by int; created empty on first access.
            get
            {
                if (_excelRowMetaDataList == null)
                {
                    _excelRowMetaDataList = new Dictionary<int, ExcelBasicMetaDataField>();
                }

                return _excelRowMetaDataList;
            }
        }

        /// <summary>
        /// Pretty much unused.
        /// </summary>
        public List<string> ExtraKeyRanges { get; set; } = new List<string>();
    }
}
