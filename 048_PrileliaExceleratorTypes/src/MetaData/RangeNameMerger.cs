using System.Collections.Generic;
using Prilelia.API.Types.MetaData;

namespace Prilelia.Excelerator.Types.MetaData
{
    /// <summary>
    /// Used to merge API server override metadata with 
    /// overrides from Excelerator.
    /// This merger class also enables Excelerator to create its own
    /// override attribute data for local use only
    /// Merge when there is no or partial Excelerator override data
    /// Assumes that the Excel data exists and therefore
    /// that there is a RangeName on the spreadsheet
    /// </summary>
    public class RangeNameMerger
    {
        public RangeNameMerger(bool useOverrideRangeName, bool usePreviousRangeName, bool usePreviousRangePrefix, string prevRangeNamePrefix, Dictionary<string, string> rangeNameMap)
        {
            UseOverrideRangeName = useOverrideRangeName;
            UsePreviousRangeName = usePreviousRangeName;
            UsePreviousRangePrefix = usePreviousRangePrefix;
            PreviousRangeNamePrefix = prevRangeNamePrefix;
            RangeNameMap = rangeNameMap;
        }

        public bool UseOverrideRangeName { get; set; }
        public bool UsePreviousRangeName { get; set; }
        public bool UsePreviousRangePrefix { get; set; }
        public string PreviousRangeNamePrefix { get; set; }

        public Dictionary<string, string> TypeNameMap { get; set; }
        public Dictionary<string, string> RangeNameMap { get; set; }
        private bool _usesDistinctRangeNames { get; set; }

        public bool UsesDistinctRangeNames
        {
            get { return _usesDistinctRangeNames; }
        }


        public ExcelMetaDataField MergeMetaData(ExcelBasicMetaDataField exBasic, MetaDataField apiMeta)
        {
            return MergeMetaData(exBasic, apiMeta, -1, apiMeta.KeyRoot);
        }

        public ExcelMetaDataField MergeMetaData(ExcelBasicMetaDataField exBasic, MetaDataField apiMeta, string useTypeName)
        {
            return MergeMetaData(exBasic, apiMeta, -1, useTypeName);
        }

        /// <summary>
        /// Applies the naming rules in priority order: the spreadsheet override name first, then
        /// the previous-version name, then a name taken from RangeNameMap, and last a name built
        /// from the type and field name.
        /// </summary>
        private ExcelMetaDataField MergeMetaData(ExcelBasicMetaDataField exBasic, MetaDataField apiMeta, int idx, string useTypeName)
        {
            // A fresh object is filled from apiMeta, so the server metadata object passed in is
            // never changed.
            ExcelMetaDataField exmeta = new ExcelMetaDataField();
            exmeta.CopyFrom(apiMeta);

            if (exBasic != null)
            {
                exmeta.ExcelData.CopyFrom(exBasic);
                // Mandatory when the API or the sheet's metadata says so.
                exmeta.IsMandatory |= exBasic.IsMandatory;
            }
            else
            {
                // With no spreadsheet metadata, the property name comes from the server key root
                // and field name, which keeps the ExcelData.PropertyName accesses below from
                // meeting null.
                exmeta.ExcelData.PropertyName = new PropertyName(exmeta.KeyRoot, exmeta.Name);
            }

            // Both the DTO type and KeyRoot are replaced by useTypeName after copying, so every
            // range name built below uses the requested type and not the server's key root.
            exmeta.ExcelData.PropertyName.DTOType = useTypeName;
            exmeta.KeyRoot = useTypeName;

            // Set the excel description from the api
            // if it's not defined in the spreadsheet meta data
            if (string.IsNullOrWhiteSpace(exmeta.ExcelData.Description))
            {
                exmeta.ExcelData.Description = exmeta.Description;
            }

            // The non-short-circuit & still evaluates UseOverrideRangeName, which has no side
            // effects, so the result is the same as with &&.
            if (!string.IsNullOrWhiteSpace(exmeta.ExcelData.OverrideRangeName) & UseOverrideRangeName)
                exmeta.RangeName = exmeta.ExcelData.OverrideRangeName;
            // Use (if only one) or all previous version names
            else if (!string.IsNullOrWhiteSpace(exmeta.ExcelData.PreviousVersionRangeName) & (UsePreviousRangeName | UsePreviousRangePrefix))
            {
                // A non-negative idx treats PreviousVersionRangeName as a format string. For
                // example, with "Line{0}" and idx 2 the name is "Line3", because the index is
                // shown starting from one.
                if (idx >= 0)
                {
                    if (UsePreviousRangePrefix)
                        exmeta.RangeName = PreviousRangeNamePrefix + string.Format(exmeta.ExcelData.PreviousVersionRangeName, idx + 1);
                    else
                        exmeta.RangeName = string.Format(exmeta.ExcelData.PreviousVersionRangeName, idx + 1);
                }
                else
                {
                    if (UsePreviousRangePrefix)
                        exmeta.RangeName = PreviousRangeNamePrefix + exmeta.ExcelData.PreviousVersionRangeName;
                    else
                        exmeta.RangeName = exmeta.ExcelData.PreviousVersionRangeName;
                }
            }
            else if (!RangeNameMap.ContainsKey(exmeta.PropertyName.FullName()))
            {
                // TryGetValue clears its out argument to null on a miss, so the type name is saved
                // first and put back. For example, with no map entry for "Order" and field "Qty",
                // the range name is "Order.Qty".
                string tmp = useTypeName;
                // TypeNameMap is never set by the constructor, so it must be assigned before
                // reaching this branch or the call throws.
                if (!TypeNameMap.TryGetValue(useTypeName, out useTypeName))
                    useTypeName = tmp;
                exmeta.RangeName = useTypeName + "." + apiMeta.Name;
            }
            else
            {
                exmeta.RangeName = RangeNameMap[exmeta.PropertyName.FullName()];
            }

            // The ?? "" makes a null on either side compare equal to an empty string. Once set,
            // the flag stays true for the life of the merger.
            if ((exmeta.PropertyName.FullName() ?? "") != (exmeta.RangeName ?? ""))
                _usesDistinctRangeNames = true;

            // This replaces any SpecialProperties copied from the spreadsheet data, rather than
            // adding to them.
            if (apiMeta.IsReadonly)
                exmeta.ExcelData.SpecialProperties = ExcelSpecialProperties.IsDownloadOnly;
            return exmeta;
        }
    }
}
