/*
 * Purchase order form of DetailLineMappingValidator, registered under that base type, that passes
 * its services straight to the base and supplies PurchaseOrderDetailDTO as the detail object.
 */
using Prilelia.Sage200.Finance.Server.POP;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Validation.POP.Detail;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.PurchaseOrder.Server.Validation.Detail
{
    public class PODetailLineMappingValidator : DetailLineMappingValidator
    {
        public PODetailLineMappingValidator(IValidatorServiceAggregate validatorServiceAggregate, IPurchaseOrderSDAO purchaseOrderSDAO, IStockSDAO stockSDAO) : base(validatorServiceAggregate, purchaseOrderSDAO, stockSDAO)
        {
        }

        protected override PurchaseOrderDetailDTO GetDetailDto()
        {
            // A new instance on every call.
            return new PurchaseOrderDetailDTO();
        }
    }
}
