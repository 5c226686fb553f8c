/*
 * Holds the Excel metadata for one DTO. ExcelMetaDataDTO is a keyed collection of
 * ExcelMetaDataField, keyed by the property's full name. Around it sit lazily created side
 * collections for transaction groups, extra key ranges, display group headings and mutually
 * exclusive ranges, plus list and complex property definitions that are only set from outside.
 * ExcelMetaDataField pairs base MetaDataField data with an ExcelBasicMetaDataField. It can produce
 * a read-only mirror field whose property name and display group carry a "Download" suffix, and
 * group names derived for downloads fall back to "MainDownloadGroup" when there is no source
 * group.
 */
using Prilelia.API.Types.MetaData;
using Prilelia.Excelerator.Types.Exceptions;
using Prilelia.Excelerator.Types.Ranges;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Text;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Types.MetaData
{
    public class ExcelMetaDataDTO : KeyedCollection<string, ExcelMetaDataField>
    {
        /// <summary>
        /// These two definition lists are not created lazily, so they stay null until assigned.
        /// DebugMe calls methods on both of them.
        /// </summary>
        MetaDataDefinitionList _listExcelProperties;
        MetaDataDefinitionList _complexExcelProperties;
        GroupMetaDataList _transactionGroups;
        List<string> _extraKeyRanges;
        Dictionary<string, List<string>> _newExtraKeyRanges; 
        ExcelDisplayGroupList _excelGroupHeadingsList;

        /// <summary>
        /// Suffix pattern for download groups, for example "Costs" becomes "CostsDownload". The
        /// same suffix is hard-coded in ExcelMetaDataField.
        /// </summary>
        internal const string DownloadRangeFormat = "{0}Download";

        MutuallyExclusiveRangeList _mutuallyExclusiveRanges;

        /// <summary>
        /// Created once in the constructor and readonly, so callers add to it but cannot replace
        /// it.
        /// </summary>
        public readonly MandatoryByTypeList MandatoryForTypeList;
        public Func<ExcelMetaDataDTO, RangeGroupStatusDTO, ISpreadsheetIO, IRangeNames, List<ErrorMessageDTO>> RangeValidationFunction;

        public ExcelMetaDataDTO()
        {
            MandatoryForTypeList = new MandatoryByTypeList();
        }

        public bool UsesDistinctRangeNames { get; set; }

        /// <summary>
        /// Created on first read, so callers get an empty list rather than null. The same pattern
        /// is used for the other lazily created collections below.
        /// </summary>
        public GroupMetaDataList TransactionGroups
        {
            get
            {
                if (_transactionGroups == null)
                {
                    _transactionGroups = new GroupMetaDataList();
                }
                return _transactionGroups;
            }
        }

        public MetaDataDefinitionList ListProperties
        {
            get
            {
                return _listExcelProperties;
            }
            set { _listExcelProperties = value; }
        }
        public MetaDataDefinitionList ComplexProperties
        {
            get
            {
                return _complexExcelProperties;
            }
            set { _complexExcelProperties = value; }
        }


        public string KeyRange { get; set; }

        public List<string> ExtraKeyRanges
        {
            get
            {
                if (_extraKeyRanges == null)
                {
                    _extraKeyRanges = new List<string>();
                }
                return _extraKeyRanges;
            }
        }

        public Dictionary<string,List<string>> NewExtraKeyRanges //Advanced way to map a single excel range with multiple properties.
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

        public List<DiscontinuedProperty> DiscontinuedProperties { get; set; }


        /// <summary>
        /// Only KeyNotFoundException is translated into ExceleratorException. Other exceptions from
        /// the lookup, such as one for a null key, pass through unchanged.
        /// </summary>
        public ExcelMetaDataField Item<T>(System.Linq.Expressions.Expression<Func<T, object>> expression)
        {
            string fullPropertyName = ExUtils.GetFullPropertyName(expression);
            try
            {
                return base[fullPropertyName];
            }
            catch (KeyNotFoundException)
            {
                throw new ExceleratorException("Attempt to access excel range: " + fullPropertyName + " that does not exist on the list");
            }
        }



        /// <summary>
        /// Uses the same "DTOType.Name" key as ExcelBasicMetaDataList, so a field can be found here
        /// by the same expression that declared it there.
        /// </summary>
        protected override string GetKeyForItem(ExcelMetaDataField exmeta)
        {
            return exmeta.PropertyName.FullName();
        }
        public ExcelDisplayGroupList ExcelGroupHeadingsList
        {
            get
            {
                if (_excelGroupHeadingsList == null)
                {
                    _excelGroupHeadingsList = new ExcelDisplayGroupList();
                }
                return _excelGroupHeadingsList;
            }
        }



        /// <summary>
        /// Searches depth first through the array metadata of a definition, treating null and ""
        /// keys as equal. On a match it returns the ArrayMetaData and the definition that directly
        /// contains it through the ref parameters. The search only descends into a nested
        /// definition whose ArrayMetaDataList is non-empty. The top-level list is read without a
        /// null check.
        /// </summary>
        private bool HasKey(MetaDataDefinition def, string key, ref ArrayMetaData arrayMetaData, ref MetaDataDefinition metadataItem)
        {
            foreach (ArrayMetaData list in def.ArrayMetaDataList)
            {
                if ((list.Key ?? "") == (key ?? ""))
                {
                    arrayMetaData = list;
                    metadataItem = def;
                    return true;
                }
                else if (list.MetaDataDefinition.ArrayMetaDataList != null && list.MetaDataDefinition.ArrayMetaDataList.Count > 0)
                {
                    if (HasKey(list.MetaDataDefinition, key, ref arrayMetaData, ref metadataItem))
                        return true;
                }
            }
            return false;
        }

        /// <summary>
        /// For example, group "Costs" with parent "Totals" becomes "CostsDownload" with parent
        /// "TotalsDownload". A group with a blank parent is placed under "MainDownloadGroup". The
        /// description is kept and the tooltip is not copied.
        /// </summary>
        private ExcelDisplayGroup CreateDownloadGroup(ExcelDisplayGroup sourceGroup)
        {
            var downGroup = new ExcelDisplayGroup(string.Format(DownloadRangeFormat, sourceGroup.ID), sourceGroup.Description);
            if (string.IsNullOrWhiteSpace(sourceGroup.ParentGroup))
            {
                downGroup.ParentGroup = "MainDownloadGroup";
            }
            else
            {
                downGroup.ParentGroup = string.Format(DownloadRangeFormat, sourceGroup.ParentGroup);
            }

            return downGroup;
        }

        /// <summary>
        /// Linear scan that treats a null and an empty range name as the same. It returns the first
        /// field with that range name, or null when none matches.
        /// </summary>
        public  ExcelMetaDataField GetForRange(string rangeName)
        {
            return this.Where(exMeta1 => (exMeta1.RangeName ?? "") == (rangeName ?? "")).FirstOrDefault();
        }

        public MutuallyExclusiveRangeList MutuallyExclusiveRanges {
            get
            {
                if (_mutuallyExclusiveRanges == null)
                {
                    _mutuallyExclusiveRanges = new MutuallyExclusiveRangeList();
                }
                return _mutuallyExclusiveRanges;
            }
        }



        public virtual void DebugMe()
        {
            int rows1 = 0;

            foreach (var mdd in this)
            {
                rows1++;
            }
            foreach (var item in TransactionGroups)
            {
            }
            foreach (var item in ExcelGroupHeadingsList)
            {
            }
            ListProperties.DebugMe();
            ComplexProperties.DebugMe();
        }

        /// <summary>
        /// Wraps any lookup failure in a KeyNotFoundException that names the property and keeps the
        /// original exception as the inner one.
        /// </summary>
        public ExcelMetaDataField GetItem(String fullPropertyName)
        {
            try
            {
                return base[fullPropertyName];
            }
            catch (Exception ex)
            {
                throw new KeyNotFoundException("Excel meta data not found for " + fullPropertyName, ex);
            }

        }
    }

    [Serializable]
    public class ExcelMetaDataField : MetaDataField
    {
        ExcelBasicMetaDataField _excelData;
        bool _isMirroredDownloadOnlyRange;

        public string PreviousFullRangeNameToUse { get; set; }
        /// <summary>
        /// Created on first read with the parameterless constructor, whose PropertyName is null.
        /// PropertyName and DebugString therefore only show a name after CopyFrom has filled it in.
        /// </summary>
        public ExcelBasicMetaDataField ExcelData
        {
            get
            {
                if (_excelData == null)
                {
                    _excelData = new ExcelBasicMetaDataField();
                }
                return _excelData;
            }
        }

        /// <summary>
        /// <para> RangeName is the new name of the range, which is defined while the property defination comes from MetaDataFields</para>
        /// If it is null/blank(i.e. HeadLine is true), in excel file, the property value is written in "InputRange".Otherwise in excel file the property value is written
        /// in RangeName excel range
        /// <para>This range name is the direct range name to be referred when the program is going to write down the property values in an excel file, or when an user
        /// reads a properties value from excels.</para>
        /// </summary>
        public string RangeName { get; set; }

        public ExcelMetaDataField ExcelMetaDataFieldDownload { get; set; }

        public PropertyName PropertyName
        {
            get { return ExcelData.PropertyName; }
        }

        /// <summary>
        /// A positive Excel-specific length overrides the base DataLength. For example,
        /// ExcelData.Length 0 with DataLength 40 gives 40, while 12 gives 12.
        /// </summary>
        public int Length
        {
            get
            {
                if (ExcelData.Length > 0)
                {
                    return ExcelData.Length;
                }
                return base.DataLength;
            }
        }

        /// <summary>
        /// Only AddDownloadMetaDataField sets this, and only on the mirror copy it creates.
        /// </summary>
        public bool IsMirroredDownloadOnlyRange
        {
            get
            {
                return _isMirroredDownloadOnlyRange;
            }
        }

        public ExcelMetaDataField()
        {

        }
        public ExcelMetaDataField(MetaDataField metaDataField)
        {
            this.CopyFrom(metaDataField);
        }

         /// <summary>
         /// ExcelData is copied first, then the base metadata. ExcelData.CopyFrom builds a new
         /// PropertyName, so renaming this copy does not rename the source field.
         /// </summary>
         public ExcelMetaDataField(MetaDataField metaDataField,ExcelBasicMetaDataField excelDataField)
        {
            this.ExcelData.CopyFrom(excelDataField);
            this.CopyFrom(metaDataField);
        }

        /// <summary>
        /// Normally, The downloadrange field is same as this one except that Download is suffixed to the property name
        /// </summary>
        /// <returns></returns>
        public ExcelMetaDataField AddDownloadMetaDataField()
        {
            // The mirror gets its own PropertyName but shares the Tags list object with this
            // field, because CopyFrom assigns Tags by reference. Calling this again replaces the
            // stored mirror with a new one.
            ExcelMetaDataFieldDownload = new ExcelMetaDataField(this,ExcelData);
            // For example, "OrderDTO.Amount" becomes "OrderDTO.AmountDownload", and the next line
            // uses that full name as the mirror's RangeName.
            ExcelMetaDataFieldDownload.ExcelData.PropertyName.Name = $"{ExcelMetaDataFieldDownload.ExcelData.PropertyName.Name}Download";
            ExcelMetaDataFieldDownload.RangeName = ExcelMetaDataFieldDownload.ExcelData.PropertyName.FullName();
            ExcelMetaDataFieldDownload.ExcelData.DisplayGroup = DownloadOnlyGroupName(ExcelData.DisplayGroup);
            ExcelMetaDataFieldDownload._isMirroredDownloadOnlyRange = true;
            // The mirror is made optional and read-only and loses its browse settings, so only the
            // original field stays editable.
            ExcelMetaDataFieldDownload.IsMandatory = false; 
            ExcelMetaDataFieldDownload.IsReadonly = true;
            ExcelMetaDataFieldDownload.ExcelData.BrowseObject = null;
            ExcelMetaDataFieldDownload.ExcelData.BrowseColumn = string.Empty;
            ExcelMetaDataFieldDownload.ExcelData.SpecialProperties = ExcelSpecialProperties.IsDownloadOnly;
            return ExcelMetaDataFieldDownload;
        }

        /// <summary>
        /// For example, "Costs" gives "CostsDownload". A blank or null group gives
        /// "MainDownloadGroup", which matches the fallback in ExcelMetaDataDTO.CreateDownloadGroup.
        /// </summary>
        public static string DownloadOnlyGroupName(string displayGroup)
        {
            if (!string.IsNullOrWhiteSpace(displayGroup))
                return $"{displayGroup}Download";

            return "MainDownloadGroup";
        }

        /// <summary>
        /// Builds a colon-separated line from the range name, the property name and the display
        /// group, followed by the base DebugString. When the full name equals Key(), only a marker
        /// is printed instead of the name repeated.
        /// </summary>
        public override string DebugString()
        {
            string baseStr = base.DebugString();

            System.Text.StringBuilder str = new StringBuilder();
            str.Append("Range name=" + RangeName);
            if (PropertyName == null)
            {
                str.Append(":Property is nothing");
            }
            else if ((PropertyName.FullName() ?? "") == (this.Key() ?? ""))
            {
                str.Append(":Property fullname=mdf key");
            }
            else
            {
                str.Append(":Property fullname=" + PropertyName.FullName());
            }
            str.Append(":group=" + ExcelData.DisplayGroup);
            str.Append(" :" + baseStr);

            return str.ToString();
        }



        public string ArrayBaseProperty { get; set; }



    }
}
