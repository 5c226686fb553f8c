/*
 * Sales order printing on top of the layout-driven document print. Only the final print step is
 * supplied here: the selected keys and the resolved layout name go to the injected sales order
 * API, and its boolean result is returned.
 */
using System;
using System.Collections.Generic;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Types.SalesOrder;

namespace Prilelia.Excelerator.Sage200.Finance.SOP
{
    public abstract class SOPPrintItems<TOrder> : DocumentLayoutItemPrint<TOrder> where TOrder : SalesOrderDTOBase
    {
        private readonly ISOPAPIBase _salesOrderAPI;

        protected SOPPrintItems(IDocumentLayoutItemPrintParams layoutItemPrintParams, ISOPAPIBase salesOrderAPI) : base(layoutItemPrintParams)
        {
            _salesOrderAPI = salesOrderAPI ?? throw new ArgumentNullException(nameof(salesOrderAPI));
        }

        protected override bool PrintItems(List<string> selectedItems, string useLayoutName)
        {
            // A true result here makes the base class show its "Report Generated." alert.
            return _salesOrderAPI.PrintItems(selectedItems, useLayoutName);
        }
    }
}
