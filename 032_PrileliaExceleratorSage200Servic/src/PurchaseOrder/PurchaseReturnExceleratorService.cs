/*
 * Binds the generic order Excelerator service to the purchase return types: return DTO, return
 * detail DTO and return base DTO. The constructor only forwards the shared service parameters.
 */
using Prilelia.Excelerator.Core;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;

namespace Prilelia.Excelerator.Sage200.Services.PurchaseOrder
{
    public class PurchaseReturnExceleratorService : OrderExceleratorService<POReturnDTO, POReturnDetailDTO, POReturnBaseDTO>
    {
        public PurchaseReturnExceleratorService(IExceleratorServicesBaseParams servicesBaseParams) : base(servicesBaseParams)
        {
        }
    }
}
