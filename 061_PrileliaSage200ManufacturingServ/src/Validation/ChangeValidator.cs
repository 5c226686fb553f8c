/*
 * Extends the stock change check so that a stock record also counts as changed when its
 * manufacturing DTO or the MseStockItem behind it is dirty or new, while keeping the base result.
 */
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Prilelia.Sage200.Stock.Server.Validation;
using Sage.Manufacturing.BusinessObjects.Stock;

namespace Prilelia.Sage200.Manufacturing.Server.Validation 
{
    /// <summary>
    /// Validates any change dependent required variables
    /// </summary>
    public class ChangeValidator : StockChangeValidator
    {
        /// <summary>
        /// Internal validation method
        /// </summary>
        /// <param name="objectToValidate"></param>
        /// <returns></returns>
        protected override bool InternalValidate(StockDto objectToValidate)
        {
            var result = base.InternalValidate(objectToValidate);

            // With no manufacturing Sage object, the base outcome and dirty flag are left as they
            // are.
            if (objectToValidate.ManufacturingDTO.SageObject != null)
            {
                // Any one flag is enough. For example, an edit to AggregateDays alone sets
                // ManufacturingDTO.IsDirty, and that marks the whole stock DTO dirty.
                var isDirty = objectToValidate.IsDirty || objectToValidate.ManufacturingDTO.IsDirty ||
                              ((MseStockItem) objectToValidate.ManufacturingDTO.SageObject).IsDirty ||
                              ((MseStockItem) objectToValidate.ManufacturingDTO.SageObject).IsNew;
                objectToValidate.IsDirty = isDirty;
            }
            // The dirty flag never alters the returned result.
            return result;
        }
    }
}
