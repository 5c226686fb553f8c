/*
 * Browse for the component code column: once a stock code is picked, CopyResults splits it into
 * warehouse and code and fills those, the description and the unit on the chosen detail line.
 */
using Prilelia.Excelerator.IxleVo.Distribution.Browse;
using Prilelia.IxleVo.Distribution.Types.ST;
using Prilelia.IxleVo.Finance.Types.BOM;


namespace Prilelia.Excelerator.BOM.Browses
{
    public class ComponentCode : StockCodeBase
    {
        public ComponentCode(Prilelia.Excelerator.Types.Browse.IBrowseExceleratorBaseParams browseParams) : base(browseParams)
        {
        }

        protected override void CopyResults(int lineIndex, StockCodeBrowseDTO resultSet)
        {
             // The first two characters become the warehouse and the rest the code, so "ABX100"
             // gives "AB" and "X100"; a code shorter than two characters throws
             // ArgumentOutOfRangeException.
             SpreadsheetIOAPI.PutValue<BOMDetailDTO>(lineIndex, x => x.ComponentCode, resultSet.StockCode.Substring(2, resultSet.StockCode.Length - 2));
             SpreadsheetIOAPI.PutValue<BOMDetailDTO>(lineIndex, x => x.ComponentWarehouse, resultSet.StockCode.Substring(0, 2));
             SpreadsheetIOAPI.PutValue<BOMDetailDTO>(lineIndex, x => x.ComponentDescription, resultSet.Description);
             SpreadsheetIOAPI.PutValue<BOMDetailDTO>(lineIndex, x => x.ComponentUnit, resultSet.Unit);
        }
    }
}
