/*
 * Checks the two manufacturing location choices on a stock item by looking each code up in the
 * list the DAO returns and turning its position into a boolean on the Sage manufacturing item.
 * Each location is checked on its own, so both invalid messages can be added in one pass. The DTO
 * is marked dirty only when a flag actually changes, and StockChangeValidator reads that flag.
 */
using System.Linq;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Prilelia.Sage200.Manufacturing.Server.Support;
using Sage.Accounting.Stock;
using Sage.Manufacturing.BusinessObjects.Stock;

namespace Prilelia.Sage200.Manufacturing.Server.Validation
{
    /// <summary>
    /// Validates the MRP recommendation and component replenishment locations against the choices
    /// the DAO lists: the first choice of each list sets the item's demand (or works order
    /// completion) warehouse flag, the second clears it.
    /// </summary>
    public class WarehouseLocationValidator : StockManufacturingBaseValidator
    {
        private readonly StockItemManufacturingSDAO _stockSDAO;

        /// <summary>
        /// The module check is handed to the base class; the DAO supplies both location lists.
        /// </summary>
        public WarehouseLocationValidator(IManufacturingModuleCheck manufacturingModuleCheck, StockItemManufacturingSDAO stockSDAO)
            : base(manufacturingModuleCheck)
        {
            _stockSDAO = stockSDAO;
        }

        protected override bool ValidateManufacturingDetails(StockItem stockItem, ManufacturingDTO manufacturingDto, MseStockItem mseStockItem)
        {
            var valid = true;

            // Blank leaves the stored flag unchanged.
            if (!string.IsNullOrWhiteSpace(manufacturingDto.RecommendationLocation))
            {
                // Position decides the flag. With locations [X, Y], a code of Y gives index 1, so
                // UseDemandWarehouse becomes false; an unknown code gives -1.
                var index = _stockSDAO.GetRecommendationLocations().FindIndex(x => x.Code == manufacturingDto.RecommendationLocation);
                if (index < 0)
                {
                    AddMessage("InvalidRecommendationLocation");
                    valid = false;
                }
                else if (mseStockItem.UseDemandWarehouse != (index == 0))
                {
                    // Set and mark dirty only when the value differs. An unchanged flag leaves
                    // IsDirty as it was, since this code never clears it.
                    mseStockItem.UseDemandWarehouse = index == 0;
                    manufacturingDto.IsDirty = true;
                }
            }

            if (!string.IsNullOrWhiteSpace(manufacturingDto.ReplenishmentLocation))
            {
                var index = _stockSDAO.GetComponentReplenishments().FindIndex(x => x.Code == manufacturingDto.ReplenishmentLocation);
                if (index < 0)
                {
                    AddMessage("InvalidReplenishmentLocation");
                    valid = false;
                }
                else if (mseStockItem.UseWOCompletionWarehouse != (index == 0))
                {
                    mseStockItem.UseWOCompletionWarehouse = index == 0;
                    manufacturingDto.IsDirty = true;
                }
            }

            // False if either code was not found. A valid code's flag is still applied even when
            // the other code fails.
            return valid;
        }
    }
}
