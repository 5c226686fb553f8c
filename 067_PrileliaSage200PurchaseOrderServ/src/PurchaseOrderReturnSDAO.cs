using System.Collections.Generic;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Types.DAO;
using Prilelia.Sage200.Finance.Server;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Types;
using Sage.Accounting.POP;
using Sage.Accounting.POP.Views;
using Prilelia.Sage200.Finance.Server.POP;
using Sage.ObjectStore;

namespace Prilelia.Sage200.PurchaseOrder.Server
{
    /// <summary>
    /// Purchase Order Data Access Object
    /// </summary>
    /// <remarks>Access for an Purchase Order</remarks>
    public class PurchaseOrderReturnSDAO : PurchaseOrderSDAO, IPurchaseOrderReturnSDAO
    {
        public PurchaseOrderReturnSDAO(IDAOServiceAggregate daoServiceAggregate, IStockSDAO stockSDAO,
            IItemByExternalId<POPOrderReturn> purchaseOrderByExternalId) : base(daoServiceAggregate, stockSDAO, purchaseOrderByExternalId)
        {

        }

        /// <summary>
        /// Find the Print POP Item
        /// </summary>
        /// <param name="documentNo">The order number.</param>
        /// <returns>A POPPrintOrderItem.</returns>     
        public POPPrintOrderItem FindPrintPOPReturn(string documentNo)
        {
            var printReturns = new POPPrintOrderReturnItems();
            printReturns.Query.Filters.Add(new Filter("DocumentNo", documentNo));
            printReturns.Find();
            var firstOrderReturn = printReturns.First;
            return firstOrderReturn;
        }

        /// <summary>
        /// Gets the purchase order as returns.
        /// </summary>
        /// <param name="dataArgs">Browse get data args.</param>
        public List<OrderDTO> GetPurchaseOrdersAsReturns(BrowseGetDataArgs dataArgs)
        {
            // Orders are read as return DTOs, so each item can be cast to POReturnDTO in the loop
            // below.
            List<OrderDTO> returnsList = GetOrders<POReturnDTO, POReturnDetailDTO>(dataArgs, FindPurchaseOrder);

            foreach (POReturnDTO dto in returnsList)
            {
                // Setup DTO as If returns has been created
                SetOrderValuesForReturns(dto);
            }
            return returnsList;
        }

        // Based on S200 function POP_ORDER.fnAmendPurchaseReturn
        private static void SetOrderValuesForReturns(POReturnDTO returnsDTO)
        {
            // Turns a read order into a new return that points back at it. Example: order PO1,
            // line 2, quantity 5 becomes ReturnsPurchaseOrderNo PO1, ReturnsPurchaseOrderQty 5,
            // OriginalLineNumber 2, LineNumber null.
            returnsDTO.ReturnsPurchaseOrderNo = returnsDTO.DocumentNo;
            returnsDTO.RequestDeliveryDate = null;

            returnsDTO.POReturnDetailList.ForEach(delegate (POReturnDetailDTO d)
                                {
                                    // A null line quantity becomes 0 and a null line number
                                    // becomes 0.
                                    d.ReturnsPurchaseOrderQty = d.LineQuantity.GetValueOrDefault();
                                    d.ReturnsPurchaseOrderNo = returnsDTO.DocumentNo;
                                    d.OriginalLineNumber = d.LineNumber.GetValueOrDefault();
                                    // Line number and sequence are cleared so the lines are
                                    // treated as new lines and not as matches for existing ones.
                                    d.LineNumber = null;
                                    d.LineSequenceNumber = null;
                                }
                );

            // Must come last, because the steps above still read DocumentNo. An empty number marks
            // the return as not yet saved.
            returnsDTO.DocumentNo = string.Empty;
        }

        /// <summary>
        /// Get purchase return
        /// </summary>
        /// <param name="documentNo">DocumentNo</param>
        /// <param name="headerOnly">Set true to populate the header only</param>
        /// <returns>Returns the Order as DTO</returns>
        public OrderDTO GetPurchaseReturn(string documentNo, bool headerOnly)
        {
            var popReturns = new POPReturns();
            popReturns.Query.Filters.Add(new Filter("DocumentNo", documentNo));
            popReturns.Find();

            var popOrder = FindPurchaseReturn(documentNo);

            if (popOrder == null)
            {
                // An unknown document number raises an exception here instead of returning null.
                throw new System.Exception("Invalid document number:" + documentNo);
            }

            PurchaseOrderDTO purchaseOrderDTO = InternalPopulate(popOrder, !headerOnly);

            popReturns.Dispose();
            popOrder.Dispose();
            return purchaseOrderDTO;
        }

        private PurchaseOrderDTO InternalPopulate(POPOrderReturn popOrder, bool includeDetails)
        {
            // Details are filled only when requested. With headerOnly set to true,
            // PurchaseOrderDetailList stays as PopulatePurchaseOrder left it.
            PurchaseOrderDTO purchaseOrder = PopulatePurchaseOrder(popOrder, null);

            if (includeDetails)
            {
                foreach (POPOrderReturnLine popOrderReturnLine in popOrder.Lines)
                {
                    purchaseOrder.PurchaseOrderDetailList.Add(PopulateOrderLine(purchaseOrder, popOrderReturnLine, null));
                }
            }

            return purchaseOrder;
        }

        /// <summary>
        /// Find the purchase order
        /// </summary>
        public POPOrderReturn FindPurchaseOrderReturn(string documentNo)
        {
            var purchReturns = new POPReturns();
            purchReturns.Query.Filters.Add(new Filter("DocumentNo", documentNo));
            purchReturns.Find();
            return purchReturns.First;
        }

        protected override POPOrderItemViews GetViewsCollectionObject()
        {
            // Switches the base class's view queries to purchase return items.
            return new POPReturnItems();
        }

        /// <summary>
        /// Gets the purchase order returns.
        /// </summary>
        /// <param name="dataArgs">The browse filter data args.</param>
        /// <returns></returns>
        public List<OrderDTO> GetPurchaseReturns(BrowseGetDataArgs dataArgs)
        {
            // Unlike GetPurchaseOrdersAsReturns, this lists existing returns found by
            // FindPurchaseOrderReturn, and their values are left as stored.
            return GetOrders<POReturnDTO, POReturnDetailDTO>(dataArgs, FindPurchaseOrderReturn);
        }

        /// <summary>
        /// Gets the order header details for the specified order numbers
        /// </summary>
        /// <param name="dataArgs">dataArgs for orders
        /// </param>
        public override List<OrderDTO> GetPurchaseOrders(BrowseGetDataArgs dataArgs)
        {
            // Called by BrowseData for CR Notes
            // Return them as CR Notes
            return GetOrders<POReturnDTO, POReturnDetailDTO>(dataArgs, FindPurchaseOrder);
        }
    }
}
