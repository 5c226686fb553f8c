/*
 * Binds the generic order Excelerator service to the purchase order types and adds no behaviour of
 * its own. The constructor only forwards the shared service parameters to the base.
 */
using Prilelia.Excelerator.Core;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;

namespace Prilelia.Excelerator.Sage200.Services.PurchaseOrder
{
    public class PurchaseOrderExceleratorService : OrderExceleratorService<PurchaseOrderDTO, PurchaseOrderDetailDTO, PurchaseOrderBaseDTO>
    {
        public PurchaseOrderExceleratorService(IExceleratorServicesBaseParams servicesBaseParams) : base(servicesBaseParams)
        {
        }
    }
}
