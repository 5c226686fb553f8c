/*
 * Reads Sage 200 sales orders into DTOs, leaning on SOPDAOBase for the shared GetOrders and
 * GetOrder logic. The list and single-order reads pass FindSalesOrder as the way to locate an
 * order. The customer-document lookup skips that path: it queries the SOPOrders collection
 * directly and fills each DTO through InternalPopulateOrder.
 */
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.OrderProcessing;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.Financials;
using Sage.Accounting.PersistentObjects;
using Sage.Accounting.SOP;
using Sage.Accounting.Stock;
using Sage.ObjectStore;
using Sage.ObjectStore.Events;
using Sage.Utils.MachineInfo;
using System;
using System.Collections.Generic;
using System.Transactions;

namespace Prilelia.Sage200.Finance.Server.SOP
{
    public class SalesOrdersDAO : SOPDAOBase, ISalesOrderSDAO
    {
        public SalesOrdersDAO(IDAOServiceAggregate daoServiceAggregate, IStockSDAO stockSDAO, INominalAccountSDAO nominalAccountSDAO, IItemByExternalId<SOPOrder> salesOrderByExternalId)
            : base(daoServiceAggregate, stockSDAO, nominalAccountSDAO, salesOrderByExternalId)
        {
        }

        public List<Types.OrderProcessing.Header.OrderDTO> GetSalesOrders(Prilelia.Sage200.Finance.Types.Browse.OrderDataServiceArgs dataArgs)
        {
            return GetOrders<SalesOrderDTO, SalesOrderItemDTO>(dataArgs, FindSalesOrder);
        }

        public virtual Types.OrderProcessing.Header.OrderDTO GetSalesOrder(string documentNo)
        {
            // This overload is virtual and forwards false for both flags, so an override changes
            // only this entry point and leaves the three-argument overload untouched.
            return GetSalesOrder(documentNo, false, false);
        }

        public Types.OrderProcessing.Header.OrderDTO GetSalesOrder(string documentNo, bool preserveSageObj, bool headerOnly)
        {            
            // FindSalesOrder runs first, and its result goes straight to GetOrder with no check
            // here.
            return GetOrder<SalesOrderDTO, SalesOrderItemDTO>(FindSalesOrder(documentNo), preserveSageObj, headerOnly);            
        }

        public List<SalesOrderDTO> GetSalesOrdersByCustomerDocumentNo(string customerDocumentNumber, string customerId)
        {
            List<SalesOrderDTO> dtos = new List<SalesOrderDTO>();
            // The collection is disposed when the using block ends, after the DTO list has been
            // built and returned from inside it.
            using(var orders = new SOPOrders())
            {
                // Both equality filters go on the same query before Find runs; if no order
                // matches, the loop never runs and an empty list is returned.
                orders.Query.Filters.Add(new Sage.ObjectStore.Filter("CustomerDocumentNo", Sage.Common.Data.FilterOperator.Equals, customerDocumentNumber));
                orders.Query.Filters.Add(new Sage.ObjectStore.Filter("Customer", Sage.Common.Data.FilterOperator.Equals, customerId));
                orders.Find();
                foreach(SOPOrder order in orders)
                {
                    SalesOrderDTO dto = new SalesOrderDTO();
                    // Each DTO is filled only by InternalPopulateOrder, not by the GetOrder path
                    // that the other reads use.
                    InternalPopulateOrder(order, dto);
                    dtos.Add(dto);
                }     

                return dtos;
            }
        }

    }


}
