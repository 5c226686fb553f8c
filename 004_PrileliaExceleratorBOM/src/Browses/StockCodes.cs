/*
 * Browse behind the header Warehouse and Product columns, and the type of the selection browse
 * that DownloadBOM shows. CopyResults splits the picked StockCode at position 2 into Warehouse and
 * Product. It also copies the code's unit into the detail ComponentUnit cell of the same line.
 */
using Prilelia.Excelerator.IxleVo.Distribution.Browse;
using Prilelia.IxleVo.Distribution.Types.ST;
using Prilelia.IxleVo.Finance.Types.BOM;

namespace Prilelia.Excelerator.BOM.Browses
{
    public class StockCodes : StockCodeBase
    {
        public StockCodes(Prilelia.Excelerator.Types.Browse.IBrowseExceleratorBaseParams browseParams) : base(browseParams)
        {
        }


        protected override void CopyResults(int lineIndex, StockCodeBrowseDTO resultSet)
        {
            SpreadsheetIOAPI.PutValue<BOMHeaderDTO>(lineIndex, x => x.Warehouse, resultSet.StockCode.Substring(0, 2));
            SpreadsheetIOAPI.PutValue<BOMHeaderDTO>(lineIndex, x => x.Product, resultSet.StockCode.Substring(2, resultSet.StockCode.Length - 2));
            SpreadsheetIOAPI.PutValue<BOMDetailDTO>(lineIndex, x => x.ComponentUnit, resultSet.Unit);
            
        }
    }
}
