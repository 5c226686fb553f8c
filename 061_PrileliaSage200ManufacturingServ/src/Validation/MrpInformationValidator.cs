/*
 * Applies the two cancel-order flags from the manufacturing DTO to the MseStockItem. Each flag is
 * applied only when supplied as non-blank text that differs from the stored value, and any change
 * marks the DTO dirty. Both fields are always examined, and a value failing IsYOrNValue adds its
 * own message and makes the method return false.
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
    /// Validates mrp information
    /// </summary>
    public class MrpInformationValidator : StockManufacturingBaseValidator
    {
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="manufacturingModuleCheck"></param>
        public MrpInformationValidator(IManufacturingModuleCheck manufacturingModuleCheck)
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
            // Failures from both fields are collected rather than stopping at the first one. For
            // example, two bad values give two messages and a result of false.
            var worksOrderValidationOK = true;
            
            // A null or whitespace value means not supplied, so the stored setting is kept.
            if (string.IsNullOrWhiteSpace(manufacturingDto.CanCancelWorksOrders) == false)
            {
                if (!manufacturingDto.CanCancelWorksOrders.IsYOrNValue())
                {
                    AddMessage("InvalidCancelWorksOrderValue");
                    worksOrderValidationOK = false;
                }

                var value = ((string) manufacturingDto.CanCancelWorksOrders).ConvertToBoolean();
                if (mseStockItem.CanCancelWorksOrders != value)
                {
                    // The dirty flag is raised only when the converted value differs from the
                    // stored one.
                    manufacturingDto.IsDirty = true;
                    mseStockItem.CanCancelWorksOrders = value;
                }
            }

            // Handled the same way as works orders, but with its own message key.
            if (string.IsNullOrWhiteSpace(manufacturingDto.CanCancelPurchaseOrders) == false)
            {
                if (!manufacturingDto.CanCancelPurchaseOrders.IsYOrNValue())
                {
                    AddMessage("InvalidCancelPurchaseOrderValue");
                    worksOrderValidationOK = false;
                }

                var value = ((string)manufacturingDto.CanCancelPurchaseOrders).ConvertToBoolean();
                if (mseStockItem.CanCancelPurchaseOrders != value)
                {
                    manufacturingDto.IsDirty = true;
                    mseStockItem.CanCancelPurchaseOrders = value;
                }
            }

            // True when neither field failed, including when neither was supplied.
            return worksOrderValidationOK;
        }
    }
}
