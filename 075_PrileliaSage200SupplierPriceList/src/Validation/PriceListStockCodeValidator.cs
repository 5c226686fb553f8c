using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.SupplierPriceList.Server.Validation
{
    /// <summary>
    /// A price list line needs a stock item of the company: without one it has no Sage line to be
    /// saved to.
    /// </summary>
    public class PriceListStockCodeValidator : DTOValidatorBase<StockItemSupplierDTO>
    {
        public override bool IsCritical => true;

        protected override bool InternalValidate(StockItemSupplierDTO objectToValidate)
        {
            if (objectToValidate.SageObject != null)
            {
                return true;
            }

            AddMessage("PriceListStockCodeValidator.InvalidStockCode", objectToValidate.StockItemCode ?? objectToValidate.SupplierStockCode ?? string.Empty);
            return false;
        }
    }
}
