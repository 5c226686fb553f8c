/*
 * Extends the shared purchase-order browse wiring for purchase returns. The document-number field,
 * the returns-order-number field and the order browse itself all use the injected returns browse.
 */
using Prilelia.Excelerator.Sage200.PurchaseOrder.Browses.Browses;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.PurchaseOrder
{
    public class PurchaseReturnsAddBrowseObjects : PurchaseOrderAddBrowseObjectsBase<POReturnDTO, Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail.POReturnDetailDTO>
    {
        private readonly PurchaseReturnsBrowse _prBrowse;

        public PurchaseReturnsAddBrowseObjects(IPurchaseReturnAddBrowseObjectsParams objectsParams)
            : base(objectsParams)
        {
            // A missing browse fails here at construction rather than later, when a field first
            // needs it.
            _prBrowse = objectsParams.prBrowse ?? throw new ArgumentNullException("prBrowse");
        }

        public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
            base.AddBrowseObjects(exMetaDataList);

            // These assignments run after the base wiring, so they take precedence over any browse
            // the base attached to these two fields.
            FindItem<POReturnDTO>(x => x.DocumentNo, exMetaDataList).BrowseObject = _prBrowse;
            FindItem<POReturnDTO>(x => x.ReturnsPurchaseOrderNo, exMetaDataList).BrowseObject = _prBrowse;
        }

        protected override Prilelia.Excelerator.Types.Interfaces.IBrowse CreateOrderBrowse()
        {
            return _prBrowse;
        }
    }
}
