/*
 * Applies the scrap percentage and bulk issue flag from a stock DTO's manufacturing part to the
 * manufacturing stock item in its SageObject. The DTO is marked dirty only for values that
 * actually change. Bulk issue is accepted as Y/N text through IsYOrNValue and ConvertToBoolean;
 * any other non-blank text fails with InvalidBulkIssueValue.
 */
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.Stock.Server.Validation {
    public class ProcessingValidator : DTOValidatorBase<StockDto> {
        protected override bool InternalValidate(StockDto objectToValidate) {
            ManufacturingDTO manufacturingStockItemDTO = objectToValidate.ManufacturingDTO;
            MessageParameters = new[] { manufacturingStockItemDTO.BulkIssue }.ToList();
            Sage.Accounting.Stock.StockItem newItem = (Sage.Accounting.Stock.StockItem)objectToValidate.SageObject;
            var sageMfgStockItem = (Sage.Manufacturing.BusinessObjects.Stock.MseStockItem) manufacturingStockItemDTO.SageObject;

            // A null scrap percent means not supplied and leaves the item's value as it is.
            if(manufacturingStockItemDTO.ScrapPercent.HasValue) {
                if(manufacturingStockItemDTO.ScrapPercent.Value != sageMfgStockItem.ScrapPercent) {
                    sageMfgStockItem.ScrapPercent = manufacturingStockItemDTO.ScrapPercent.Value;
                    manufacturingStockItemDTO.IsDirty = true;
                }
            }

            // A blank or null bulk issue leaves the item unchanged. The scrap percent above has
            // already been applied even if this check then fails.
            if(!string.IsNullOrWhiteSpace(manufacturingStockItemDTO.BulkIssue)) {
                if(!manufacturingStockItemDTO.BulkIssue.IsYOrNValue()) {
                    AddMessage("InvalidBulkIssueValue");
                    return false;
                }
                bool bulkIssue = manufacturingStockItemDTO.BulkIssue.ConvertToBoolean();
                if(sageMfgStockItem.BulkIssue != bulkIssue) {
                    sageMfgStockItem.BulkIssue = bulkIssue;
                    manufacturingStockItemDTO.IsDirty = true;
                }
            }

            return true;
        }
    }
}
