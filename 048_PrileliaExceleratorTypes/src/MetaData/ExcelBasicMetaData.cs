using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.Excelerator.Exceptions;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.Ranges;

namespace Prilelia.Excelerator.Types.MetaData
{
    /// <summary>
    /// Metadata for one module. Its collections are created on first access, so they are never null
    /// when read through the properties.
    /// </summary>
    public class ExcelBasicMetaData
    {
        private Dictionary<string, string> _typeNameMap;
        private Dictionary<string, string> _rangeNameMap;
        private ExcelBasicMetaDataList _metaDataFields;
        private ExcelDisplayGroupList _groupHeadingsList;
        private KeyRangeList _extraKeyRanges;
        private Dictionary<string, List<string>> _newExtraKeyRanges;

        /// <summary>
        /// Given a key value, returns the business DTO it identifies.
        /// </summary>
        public Func<string, Prilelia.DTO.Base.MainBusinessDTO> KeyRangeFunc;

        internal ExcelArrayMetaDataList _excelArrayMetaDataList;
        private MutuallyExclusiveRangeList _mutuallyExclusiveRanges;


        /// <summary>
        /// Set once in the constructor; the list itself can still be changed.
        /// </summary>
        public readonly MandatoryByTypeList MandatoryForTypeList;

        public ExcelBasicMetaData()
        {
            this.MandatoryForTypeList = new MandatoryByTypeList();
        }

        /// <summary>
        /// Maps Xml DTO type names (from the return of a Get metadata call) to Excelerator utilized ones
        /// </summary>
        /// <example>
        /// {Integrated, BaseDto}
        /// </example>
        public Dictionary<string, string> TypeNameMap
        {
            get
            {
                if (_typeNameMap == null)
                {
                    _typeNameMap = new Dictionary<string, string>();
                }

                return _typeNameMap;
            }
        }

        /// <summary>
        /// Maps Xml DTO Base type names (from the return of a Get metadata call) to Excelerator utilized ones
        /// </summary>
        /// <example>
        /// {IntegratedBaseName, NameBaseDto}   
        /// </example>
        public Dictionary<string, string> RangeNameMap
        {
            get
            {
                if (_rangeNameMap == null)
                {
                    _rangeNameMap = new Dictionary<string, string>();
                }

                return _rangeNameMap;
            }
        }

        /// <summary>
        /// The entire ExcelBasicMetaData list (contains all information)
        /// </summary>
        public ExcelBasicMetaDataList MetaDataFields
        {
            get
            {
                if (_metaDataFields == null)
                {
                    _metaDataFields = new ExcelBasicMetaDataList();
                }

                return _metaDataFields;
            }
        }

        public ExcelDisplayGroupList GroupHeadingsList
        {
            get
            {
                if (_groupHeadingsList == null)
                {
                    _groupHeadingsList = new ExcelDisplayGroupList();
                }

                return _groupHeadingsList;
            }
        }

        /// <summary>
        /// An excel range containing the unique primary id (name) of the group
        /// </summary>
        public string KeyRange { get; set; }

        public KeyRangeList ExtraKeyRanges
        {
            get
            {
                if (_extraKeyRanges == null)
                {
                    _extraKeyRanges = new KeyRangeList();
                }

                return _extraKeyRanges;
            }
        }

        public Dictionary<string, List<string>> NewExtraKeyRanges
        {
            get
            {
                if (_newExtraKeyRanges == null)
                {
                    _newExtraKeyRanges = new Dictionary<string, List<string>>();
                }

                return _newExtraKeyRanges;
            }
        }

        /// <summary>
        /// Used in downloads where the prefix is different to the name of the range with the worksheet inserted in it
        /// </summary>
        /// no trailing underscores
        public string PreviousRangeNamePrefix { get; set; }

        public bool HasDownloadOnlyRanges { get; set; } = true;

        /// <summary>
        /// The list of array meta-data
        /// </summary>
        public ExcelArrayMetaDataList ExcelArrayMetaDataList
        {
            get
            {
                if (_excelArrayMetaDataList == null)
                {
                    this._excelArrayMetaDataList = new ExcelArrayMetaDataList();
                    // The parent link is set only when the list is created here; a list assigned
                    // straight to the internal field gets no parent.
                    this._excelArrayMetaDataList.SetParent(this);
                }

                return _excelArrayMetaDataList;
            }
        }

        public MutuallyExclusiveRangeList MutuallyExclusiveRanges
        {
            get
            {
                if (_mutuallyExclusiveRanges == null)
                {
                    _mutuallyExclusiveRanges = new MutuallyExclusiveRangeList();
                }

                return _mutuallyExclusiveRanges;
            }
        }

        /// <summary>
        /// Used for the validation of various ranges on a sheet (i.e. checking for consistency or ranges "not allowed together" or
        /// giving warnings if a group is missing).
        /// </summary>
        public Func<ExcelMetaDataDTO, RangeGroupStatusDTO, ISpreadsheetIO, IRangeNames, List<Prilelia.DTO.Base.ErrorMessageDTO>> RangeValidationFunction;
    }

}
