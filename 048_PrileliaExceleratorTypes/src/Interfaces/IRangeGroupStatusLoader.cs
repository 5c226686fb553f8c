/*
 * Builds range group status from a given Excel metadata object.
 */
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.Types.Ranges;

namespace Prilelia.Excelerator.Types.Interfaces
{
    public interface IRangeGroupStatusLoader
    {
        RangeGroupStatusDTO GetRangesStatus(ExcelMetaDataDTO excelMetaDataDto);
    }
}
