using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server.Validation.POP.Detail;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Prilelia.Sage200.Finance.Server.Stock;

namespace Prilelia.Sage200.PurchaseOrder.Server.Validation.Detail
{
    /// <summary>
    /// Validates requested delivery dates and quantities not less than quantity
    /// </summary>
    internal class PODetailLineMappingValidator : PODetailLineMappingValidatorBase<StockDTO>
    {
        /// <summary>
        /// All checks live in the base class. This subclass only fixes the stock type to StockDTO,
        /// so the container can build it and hand it out as DetailLineMappingValidator.
        /// </summary>
        public PODetailLineMappingValidator(IStockSDAO stockSDAO) : base(stockSDAO)
        {
        }
    }
}
