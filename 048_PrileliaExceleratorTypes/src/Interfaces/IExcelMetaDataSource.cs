/*
 * Supplies basic Excel metadata from whichever source implements it.
 */
using Prilelia.Excelerator.Types.MetaData;

namespace Prilelia.Excelerator.Types.Interfaces
{
    public interface IExcelMetaDataSource
    {
        ExcelBasicMetaData GetMetaData();
    }
}
