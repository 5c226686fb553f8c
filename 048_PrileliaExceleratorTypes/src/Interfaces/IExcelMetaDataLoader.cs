using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.MetaData;

namespace Prilelia.Excelerator.Types.Interfaces
{
    /// <summary>
    /// Defines an object the loads the Excel meta data from the cache if required, otherwise from an external source.
    /// </summary>
    public interface IExcelMetaDataLoader
    {
        bool MergeByMetadata {get; set;}

        /// <summary>
        /// Returns the same ExcelMetaDataDTO type that the read-only cache hands out.
        /// </summary>
        ExcelMetaDataDTO LoadMetaData();
    }
}
