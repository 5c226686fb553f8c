/*
 * Read-only access to cached Excel metadata; IExcelMetaDataCache adds clearing.
 */
using Prilelia.Excelerator.Types.MetaData;

namespace Prilelia.Excelerator.Types.Interfaces
{
    public interface IReadonlyExcelMetaDataCache
    {
        ExcelMetaDataDTO GetData();
    }
}
