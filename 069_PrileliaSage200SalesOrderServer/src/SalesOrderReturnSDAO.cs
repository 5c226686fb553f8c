using System.Collections.Generic;
using System.Linq;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.SOP;
using Sage.Accounting.SOP.Views;
using Sage.ObjectStore;



namespace Prilelia.Sage200.SalesOrder.Server
{
    /// <summary>
    /// DAO for Sales Order Returns
    /// </summary>
    public class SalesOrderReturnSDAO : SOPDAOBase, ISalesOrderReturnSDAO
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public SalesOrderReturnSDAO(IDAOServiceAggregate daoServiceAggregate, IStockSDAO stockSDAO,
            INominalAccountSDAO nominalAccountSDAO, IItemByExternalId<SOPOrder> salesOrderByExternalId) : base(
            daoServiceAggregate, stockSDAO, nominalAccountSDAO, salesOrderByExternalId)
        {
        }

        /// <summary>
        /// Set any additional <see cref="SOPOrderReturn"/> fields from a <see cref="SalesOrderDTOBase"/>
        /// </summary>
        /// <param name="sopOrder">the so return to be updated</param>
        /// <param name="salesOrderDto">the dto with updates to be used</param>
        protected override void PopulatePaymentOrder(SOPOrderReturn sopOrder, SalesOrderDTOBase salesOrderDto)
        {
        }

        /// <summary>
        /// Populate delivery dates
        /// </summary>
        /// <param name="sopOrder">the sales order being modified</param>
        /// <param name="salesOrder">the changes data</param>
        protected override void PopulateDeliveryDates(SOPOrderReturn sopOrder, SalesOrderDTOBase salesOrder)
        {
        }

        /// <summary>
        /// Find based on Document Number
        /// </summary>
        /// <param name="documentNo"></param>
        /// <returns></returns>
        public SOPOrderReturn FindSalesOrderReturn(string documentNo)
        {
            // The collection is disposed on exit while its first item is returned, so the caller
            // gets that order and must dispose it.
            using (var sopOrder = new SOPReturns())
            {
                // An exact DocumentNo filter; a number that matches nothing gives a null First.
                sopOrder.Query.Filters.Add(new Filter("DocumentNo", documentNo));
                sopOrder.Find();
                return sopOrder.First;
            }
        }

        /// <summary>
        /// Retrieves and returns <see cref="SOPOrderItemViews"/>
        /// </summary>
        /// <returns></returns>
        protected override SOPOrderItemViews GetViewsCollectionObject()
        {
            return new SOPReturnItems();
        }

        /// <summary>
        /// Gets Sales Returns
        /// </summary>
        /// <param name="dataArgs"></param>
        /// <returns></returns>
        public List<OrderDTO> GetSalesReturns(OrderDataServiceArgs dataArgs)
        {
            return GetOrders<ReturnDTO, ReturnItemDTO>(dataArgs, FindSalesOrderReturn);
        }

        /// <summary>
        /// Gets Sales Orders as Returns
        /// </summary>
        /// <param name="dataArgs"></param>
        /// <returns></returns>
        public List<OrderDTO> GetSalesOrdersAsReturns(OrderDataServiceArgs dataArgs)
        {
            // Orders are read through FindSalesOrder but shaped as ReturnDTO so they can be
            // submitted as new returns.
            var returnsDTO = this.GetOrders<ReturnDTO, ReturnItemDTO>(dataArgs, FindSalesOrder);

            foreach (var item in returnsDTO)
            {
                SetOrderValuesForReturns((ReturnDTO)item);
            }

            return returnsDTO;
        }

        private void SetOrderValuesForReturns( ReturnDTO returnsDTO)
        {
            // The order number is copied before DocumentNo is cleared at the end of this method,
            // because that clear would lose it.
            returnsDTO.ReturnsSalesOrderNo = returnsDTO.DocumentNo;
            returnsDTO.ReturnItemList.ForEach(d =>
            {
                // The return starts with the full ordered quantity and price; a missing quantity
                // becomes 0.
                d.ReturnsSalesOrderQty = d.LineQuantity.GetValueOrDefault();
                d.ReturnsSalesOrderNo = returnsDTO.DocumentNo;
                d.ReturnsSalesOrderPrice = d.UnitPrice;
                d.OriginalLineNumber = d.LineNumber.GetValueOrDefault(0);
                // Line numbers are cleared so the lines are saved as new lines, and the original
                // number is kept in OriginalLineNumber.
                d.LineNumber = null;
                d.LineSequenceNumber = null;
            });
            // An empty document number makes the draft save as a new return instead of updating
            // the order.
            returnsDTO.DocumentNo = string.Empty;
        }
    }
}
