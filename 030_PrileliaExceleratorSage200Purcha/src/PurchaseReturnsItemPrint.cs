/*
 * Prints selected purchase returns through the returns API, supplying the default layout name, the
 * selection field, a caption and a help page for the shared document layout printer.
 */
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.PurchaseOrder;
using System;
using System.Collections.Generic;
using System.Linq.Expressions;

namespace Prilelia.Excelerator.Sage200.PurchaseOrder
{
    public class PurchaseReturnsItemPrint : DocumentLayoutItemPrint<POReturnDTO>
    {
        private readonly IPurchaseReturnsAPI _purchaseReturnsAPI;

        public PurchaseReturnsItemPrint(IDocumentLayoutItemPrintParams layoutItemPrintParams,
            IPurchaseReturnsAPI purchaseReturnsAPI) : base(layoutItemPrintParams)
        {
            // A null API is rejected at construction, so PrintItems always has an instance to
            // call.
            _purchaseReturnsAPI = purchaseReturnsAPI ?? throw new ArgumentNullException(nameof(purchaseReturnsAPI));
        }

        protected override bool PrintItems(List<string> selectedItems, string useLayoutName)
        {
            // Success is whatever the returns API's PrintOrders reports for the selected items and
            // layout name.
            return _purchaseReturnsAPI.PrintOrders(selectedItems, useLayoutName);
        }

        protected override string DefaultLayout => "POPOrder";
        /// <summary>
        /// Returns are picked by DocumentNo.
        /// </summary>
        protected override Expression<Func<POReturnDTO, object>> PrimaryRange => x => x.DocumentNo;
        protected override string BrowseSelectionCaption => "returns";
        protected override string HelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/purchase-returns-printing";
    }
}
