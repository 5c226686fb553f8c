/*
 * IBrowseBase holds what every browse has: selection mode, a fast-entry flag, the typed value, a
 * no-filter-on-single-match switch, and DisplayBrowse, which returns a bool. IBrowse adds where
 * the browse sits: an index, the current range's metadata field, and an offset inside the browse
 * range.
 */
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;

namespace Prilelia.Excelerator.Types.Interfaces
{
    public interface IBrowse : IBrowseBase
    {
        int Index { get; set;  }

        ExcelMetaDataField CurrentRange { get; set; }

        int OffsetInBrowseRange { get; set; }

    }

    public interface IBrowseBase
    {
        bool UseMultiSelection {get; set;}

        bool DisplayBrowse();

        bool IsFastEntry { get; set; }

        string EnteredValue {get; set;}
        bool DontFilterIfOneFound { get; set; }
    }

    

}
