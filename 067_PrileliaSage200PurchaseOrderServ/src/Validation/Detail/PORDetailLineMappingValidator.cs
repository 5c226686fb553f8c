/*
 * Reuses the shared detail-line mapping validation for purchase returns; its only change is which
 * detail DTO instance the base class gets from GetDetailDto.
 */
using Prilelia.Sage200.Finance.Server.POP;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Validation.POP.Detail;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.PurchaseOrder.Server.Validation.Detail
{
    public class PORDetailLineMappingValidator : DetailLineMappingValidator
    {
        public PORDetailLineMappingValidator(IValidatorServiceAggregate validatorServiceAggregate, IPurchaseOrderSDAO purchaseOrderSDAO, IStockSDAO stockSDAO) : base(validatorServiceAggregate, purchaseOrderSDAO, stockSDAO)
        {
        }

        protected override PurchaseOrderDetailDTO GetDetailDto()
        {
            // Each call builds a fresh POReturnDetailDTO, handed back under its
            // PurchaseOrderDetailDTO type, so no mapped state is shared between calls.
            return new POReturnDetailDTO();
        }
    }
}
