/*
 * Browse for the component unit column; picking a stock unit writes only its UnitCode into
 * ComponentUnit on the chosen detail line.
 */
using Prilelia.Excelerator.IxleVo.Distribution.Browse;
using Prilelia.IxleVo.Distribution.Types.ST;
using Prilelia.IxleVo.Finance.Types.BOM;

namespace Prilelia.Excelerator.BOM.Browses
{
    public class ComponentUnit : StockUnits
    {
        public ComponentUnit(Prilelia.Excelerator.Types.Browse.IBrowseExceleratorBaseParams browseParams) : base(browseParams)
        {
        }

        protected override void CopyResults(int lineIndex, STUnitDDTO resultSet)
        {
            SpreadsheetIOAPI.PutValue<BOMDetailDTO>(lineIndex, x => x.ComponentUnit, resultSet.UnitCode);
        }
    }
}
