/*
 * Rejects a row whose usual order quantity is below its minimum order quantity, and passes
 * whenever either value is missing.
 */
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.SupplierPriceList.Server.Validation
{
    public class UsualOrderQuantityValidator : DTOValidatorBase<StockItemSupplierDTO>
    {
        protected override bool InternalValidate(StockItemSupplierDTO stItem)
        {
            if (stItem.MinimumOrderQuantity != null)
            {
                if (stItem.UsualOrderQuantity != null)
                {
                    // Equal values pass. With usual 5 and minimum 10, the message gets "5.00" and
                    // "10.00".
                    if (stItem.UsualOrderQuantity.Value < stItem.MinimumOrderQuantity.Value)
                    {
                        this.AddMessage("UsualOrderQuantityException", new[] { stItem.UsualOrderQuantity.Value.ToString("0.00"), stItem.MinimumOrderQuantity.Value.ToString("0.00") });
                        return false;
                    }
                }
            }

            return true;
        }
    }
}
