/*
 * Browse for the component warehouse column. It writes the same four detail cells as the
 * ComponentCode browse, with the warehouse written first.
 */
using Prilelia.Excelerator.IxleVo.Distribution.Browse;
using Prilelia.IxleVo.Distribution.Types.ST;
using Prilelia.IxleVo.Finance.Types.BOM;

namespace Prilelia.Excelerator.BOM.Browses
{
    public class ComponentWarehouse : StockCodeBase
    {
        public ComponentWarehouse(Prilelia.Excelerator.Types.Browse.IBrowseExceleratorBaseParams browseParams) : base(browseParams)
        {
        }

        protected override void CopyResults(int lineIndex, StockCodeBrowseDTO resultSet)
        {
            // Splits the picked StockCode at position 2, so "ABX100" gives warehouse "AB" and code
            // "X100"; a code shorter than two characters throws.
            SpreadsheetIOAPI.PutValue<BOMDetailDTO>(lineIndex, x => x.ComponentWarehouse, resultSet.StockCode.Substring(0, 2));
            SpreadsheetIOAPI.PutValue<BOMDetailDTO>(lineIndex, x => x.ComponentCode, resultSet.StockCode.Substring(2, resultSet.StockCode.Length - 2));
            SpreadsheetIOAPI.PutValue<BOMDetailDTO>(lineIndex, x => x.ComponentDescription, resultSet.Description);
            SpreadsheetIOAPI.PutValue<BOMDetailDTO>(lineIndex, x => x.ComponentUnit, resultSet.Unit);
        }
    }
}
