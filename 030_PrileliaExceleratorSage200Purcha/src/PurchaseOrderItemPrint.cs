/*
 * Prints selected purchase orders through the purchase order API, supplying the default layout,
 * selection field, caption and help page that the document layout printer base expects.
 */
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Finance.Types.PurchaseOrder;
using System;
using System.Collections.Generic;
using System.Linq.Expressions;

namespace Prilelia.Excelerator.Sage200.PurchaseOrder
{
    public class PurchaseOrderItemPrint : DocumentLayoutItemPrint<PurchaseOrderDTO>
    {
        private readonly IPurchaseOrderAPI _purchaseOrderAPI;

        public PurchaseOrderItemPrint(IDocumentLayoutItemPrintParams layoutItemPrintParams, IPurchaseOrderAPI purchaseOrderAPI) : base(layoutItemPrintParams)
        {
            // The API is required up front; a null argument throws before any print is attempted.
            _purchaseOrderAPI = purchaseOrderAPI ?? throw new ArgumentNullException(nameof(purchaseOrderAPI));
        }

        protected override bool PrintItems(List<string> selectedItems, string useLayoutName)
        {
            // The boolean result comes straight from the API's PrintOrders for the selected items
            // and the chosen layout name.
            return _purchaseOrderAPI.PrintOrders(selectedItems, useLayoutName);
        }

        protected override string DefaultLayout => "POPOrder";
        /// <summary>
        /// Orders are selected and identified by DocumentNo.
        /// </summary>
        protected override Expression<Func<PurchaseOrderDTO, object>> PrimaryRange => x => x.DocumentNo;
        protected override string BrowseSelectionCaption => "Purchase Orders";
        protected override string HelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/purchase-orders-printing";
    }
}
