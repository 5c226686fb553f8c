/*
 * Declares the data-access operations behind BOM records: reading units and headers, inserting a
 * header, reading the current revision number, loading component details, and deleting by the
 * warhouse and product strings.
 */
using System.Collections.Generic;
using Prilelia.IxleVo.Common;
using Prilelia.DTO.Base;
using Prilelia.IxleVo.Finance.Types.BOM;
using Prilelia.IxleVo.Distribution.Types.ST;

namespace Prilelia.IxleVo.BOM
{
    public interface IBOMDAO
    {
        List<CodeAndNameDTO> GetUnits();
        List<BOMHeaderDTO> GetData(List<StockCodeBrowseDTO> codes);
        void Insert(BOMHeaderDTO bomItem);
        string GetCurrentRevisionNumber(string warhouse, string product);
        BOMHeaderDTO GetComponentProductDetails(BOMHeaderDTO header);
        bool Delete(string warhouse, string product);
        string GetDeletedDetails(BOMHeaderDTO header);
    };
}
