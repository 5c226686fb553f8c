/*
 * Turns a metadata field or a partial name into a full range name. The two settable flags,
 * UseSheetRangeNames and UsingSheetRangeNames, concern sheet-level range names.
 */
namespace Prilelia.Excelerator.Types.Interfaces
{
    public interface IRangeNames
    {
        string FullRangeName(MetaData.ExcelMetaDataField exMeta);

        string FullRangeName(string partialName);

        bool UseSheetRangeNames { get; set; }

        bool UsingSheetRangeNames { get; set; }
    }
}
