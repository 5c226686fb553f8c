/*
 * Copies the works-order batch minimum quantity from a stock DTO's manufacturing part onto the
 * manufacturing stock item in that part's SageObject. A null quantity leaves the item unchanged,
 * and the check always passes.
 */
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Prilelia.Sage200.Server.Validation;
using Sage.Manufacturing.BusinessObjects.Stock.Factories;

namespace Prilelia.Sage200.Stock.Server.Validation {
    public class MinimumOrderBatchQuantityValidator : DTOValidatorBase<StockDto> {
        protected override bool InternalValidate(StockDto objectToValidate) {
            ManufacturingDTO manufacturingStockItemDTO = objectToValidate.ManufacturingDTO;
            MessageParameters = new[] { manufacturingStockItemDTO.CostHeading }.ToList();
            var sageMfgStockItem = (Sage.Manufacturing.BusinessObjects.Stock.MseStockItem) manufacturingStockItemDTO.SageObject;

            // Comparing before assigning means only a real change flags the manufacturing DTO
            // dirty. The cast to decimal runs only once the value is known to be present.
            if(manufacturingStockItemDTO.WorksOrderBatchMinQty!=null && sageMfgStockItem.WorksOrderBatchMinQty != manufacturingStockItemDTO.WorksOrderBatchMinQty) {
                sageMfgStockItem.WorksOrderBatchMinQty = (decimal)manufacturingStockItemDTO.WorksOrderBatchMinQty;
                manufacturingStockItemDTO.IsDirty = true;
            }

            return true;
        }

    }
}
