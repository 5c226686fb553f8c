/*
 * Declares the data-access contract for purchase returns. It adds return lookups, browse queries
 * and print lookups on top of the purchase-order, order and base DAO contracts.
 */
namespace Prilelia.Sage200.PurchaseOrder.Server
{
    using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
    using Prilelia.Sage200.Finance.Server.POP;
    using Prilelia.Sage200.Types.DAO;
    using Prilelia.Sage200.Finance.Server.OrderProcessing;
    using Sage.Accounting.POP;
    using System.Collections.Generic;
    using Prilelia.DTO.Base.Models;
    using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;

    public interface IPurchaseOrderReturnSDAO : IPurchaseOrderSDAO, IOrderSDAO, ISageBaseDAO
    {
        OrderDTO GetPurchaseReturn(string documentNo, bool headerOnly);
        List<OrderDTO> GetPurchaseReturns(BrowseGetDataArgs dataArgs);
        /// <summary>
        /// Loads the Sage return object by document number. Both the returns API and the returns
        /// validator rely on it.
        /// </summary>
        POPOrderReturn FindPurchaseOrderReturn(string documentNo);
        POPPrintOrderItem FindPrintPOPReturn(string documentNo);
        List<OrderDTO> GetPurchaseOrdersAsReturns(BrowseGetDataArgs dataArgs);
    }
}
