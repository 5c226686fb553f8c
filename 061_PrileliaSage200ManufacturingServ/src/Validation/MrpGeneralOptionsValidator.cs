/*
 * Copies the general MRP options from the manufacturing DTO onto the MseStockItem and marks the
 * DTO dirty only when a stored value actually changes. A null AggregateDays or a blank Linked
 * leaves that field unchanged, and a Linked value failing IsYOrNValue adds a message and returns
 * false.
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
    /// Validates general options
    /// </summary>
    public class MrpGeneralOptionsValidator : StockManufacturingBaseValidator
    {
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="manufacturingModuleCheck"></param>
        public MrpGeneralOptionsValidator(IManufacturingModuleCheck manufacturingModuleCheck)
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
            // Null means the field was not supplied, so the stored aggregate days are kept.
            if (manufacturingDto.AggregateDays != null)
            {
                // Comparing first means an unchanged value, for example 7 sent when 7 is stored,
                // leaves IsDirty untouched.
                if (manufacturingDto.AggregateDays.Value != mseStockItem.AggregateDays)
                {
                    mseStockItem.AggregateDays = manufacturingDto.AggregateDays.Value;
                    manufacturingDto.IsDirty = true;
                }
            } 

            if (string.IsNullOrWhiteSpace(manufacturingDto.Linked) == false)
            {
                // This returns at once, so Linked keeps its stored value, although an
                // AggregateDays change above has already been applied.
                if (!manufacturingDto.Linked.IsYOrNValue())
                {
                    AddMessage("InvalidLinkedValue");
                    return false;
                }
                // This line is reached only for values that passed IsYOrNValue.
                var value = ((string) manufacturingDto.Linked).ConvertToBoolean();
                if (mseStockItem.Linked != value)
                {
                    mseStockItem.Linked = value;
                    manufacturingDto.IsDirty = true;
                }
            }

            // Returns true even when neither field was supplied.
            return true;
        }
    }
}
