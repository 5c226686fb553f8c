/*
 * Extends the browse parameter set with the spreadsheet input/output API and a read-only view of
 * the range group status cache.
 */
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Types.Browse
{
    public interface IBrowseExceleratorBaseParams : INewBrowseParams
    {
        ISpreadsheetIOAPI SpreadsheetIOAPI { get; set; }
        IReadonlyRangeGroupStatusCache RangeGroupStatusCache { get; set; }
    }
}
