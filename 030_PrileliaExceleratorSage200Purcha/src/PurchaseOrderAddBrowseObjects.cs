/*
 * Concrete browse setup for standard purchase orders: it takes a required purchase order browse
 * from its parameters and returns it as the browse the base class attaches to the document number
 * field.
 */
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using System;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Sage200.PurchaseOrder.Browses;

namespace Prilelia.Excelerator.Sage200.PurchaseOrder
{
    public class PurchaseOrderAddBrowseObjects:PurchaseOrderAddBrowseObjectsBase<PurchaseOrderDTO, PurchaseOrderDetailDTO>
    {
        private PurchaseOrderBrowse<PurchaseOrderDTO, PurchaseOrderDetailDTO> _poBrowse;

        public PurchaseOrderAddBrowseObjects(IPurchaseOrderAddBrowseObjectsParams<PurchaseOrderDTO, PurchaseOrderDetailDTO> objectsParams) : base(objectsParams)
        {
            // A missing poBrowse fails construction at once, rather than later when the document
            // number browse is first requested.
            _poBrowse = objectsParams.poBrowse ?? throw new ArgumentNullException(nameof(objectsParams.poBrowse));
        }

        protected override IBrowse CreateOrderBrowse()
        {
            return _poBrowse;
        }
    }
}
