/*
 * Applies the works order batch maximum and the reapply-reorder-level flag from the manufacturing
 * DTO to the MseStockItem, marking the DTO dirty only when a stored value changes. An
 * ApplyReorderLevelAfterMaximum value failing IsYOrNValue adds a message and returns false at
 * once, after any batch maximum change has already been made.
 */
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Sage.Accounting.Stock;
using Sage.Manufacturing.BusinessObjects.Stock;
using Prilelia.Sage200.Manufacturing.Server.Support;

namespace Prilelia.Sage200.Manufacturing.Server.Validation 
{
    /// <summary>
    /// Validates order batch quantities
    /// </summary>
    public class OrderBatchQuantitiesValidator : StockManufacturingBaseValidator
    {
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="manufacturingModuleCheck"></param>
        public OrderBatchQuantitiesValidator(IManufacturingModuleCheck manufacturingModuleCheck)
            : base(manufacturingModuleCheck)
        {
        }

        /// <summary>
        /// Validates the manufacturing details.
        /// </summary>
        /// <param name="stockItem">The main stock item.</param>
        /// <param name="manufacturingDto">The manufacturing dto.</param>
        /// <param name="mseStockItem">The mfg stock item.</param>
        /// <returns></returns>
        protected override bool ValidateManufacturingDetails(StockItem stockItem, ManufacturingDTO manufacturingDto, MseStockItem mseStockItem)
        {
            // Null means not supplied. This method places no bounds on the quantity, so zero or a
            // negative number is taken as given.
            if (manufacturingDto.WorksOrderBatchMaxQty != null)
            {
                // The nullable DTO value is known to be non-null here, so this is a plain value
                // comparison.
                if (mseStockItem.WorksOrderBatchMaxQty != manufacturingDto.WorksOrderBatchMaxQty)
                {
                    mseStockItem.WorksOrderBatchMaxQty = manufacturingDto.WorksOrderBatchMaxQty.Value;
                    manufacturingDto.IsDirty = true;
                }
            }

            // A null or whitespace flag means not supplied, so the stored flag is kept.
            if (string.IsNullOrWhiteSpace(manufacturingDto.ApplyReorderLevelAfterMaximum) == false)
            {
                if (!manufacturingDto.ApplyReorderLevelAfterMaximum.IsYOrNValue())
                {
                    AddMessage("InvalidReapplyOrderValue");
                    // This stops here, so the flag keeps its stored value.
                    return false;
                }

                // This line is reached only for values that passed IsYOrNValue.
                var value = ((string) manufacturingDto.ApplyReorderLevelAfterMaximum).ConvertToBoolean();
                if (mseStockItem.ApplyReorderLevelAfterMaximum != value)
                {
                    mseStockItem.ApplyReorderLevelAfterMaximum = value;
                    manufacturingDto.IsDirty = true;
                }
            }

            // Returns true also when neither field was supplied or nothing changed.
            return true;
        }
    }
}
