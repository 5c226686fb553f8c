/*
 * Base set of parameters shared by every add-browse parameter set. Only YesNoBrowse can be set.
 */
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public interface IS200AddBrowseObjectsParams
    {
        IExcelMetaDataCache ExcelMetaDataCache { get; }
        IBrowseCompany BrowseCompany { get; }
        IDateBrowse DateBrowse { get; }
        IYesNoBrowse YesNoBrowse { get; set; }
    }
}
