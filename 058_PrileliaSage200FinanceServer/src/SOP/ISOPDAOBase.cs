/*
 * The sales order processing base adds customer delivery addresses, payment methods and
 * confirmation intents to the shared order lookups. It finds Sage orders, returns, invoices and
 * quotes by document number. It also lists quotes and print layouts and deletes item lines.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.OrderProcessing;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Sage.Accounting.SOP;

namespace Prilelia.Sage200.Finance.Server.SOP {
    public interface ISOPDAOBase : IOrderSDAO {
        List<DeliveryAddressDTO> GetCustomerAddresses(string customerName);
        SOPPaymentMethod FindPaymentMethod(string methodName);
        SOPConfirmationIntentEnum FindConfirmationValue(string name);
        /// <summary>
        /// Takes a DTO rather than a document number, and returns SOPOrderReturn, the same type
        /// returned for sales returns and invoices.
        /// </summary>
        SOPOrderReturn FindSageObject(SalesOrderDTOBase salesOrderDTOBase);
        SOPOrder FindSalesOrder(string documentNo);
        SOPOrderReturn FindSalesReturn(string documentNo);
        SOPOrderReturn FindSalesInvoice(string documentNo, string documentType);
        SOPQuote FindQuotation(string documentNo);
        List<object> OrdersByFieldsAsObjects(BrowseGetDataArgs dataArgs);
        List<string> GetPrintLayouts();
        List<QuotationDTO> GetSalesQuotes(OrderStatusFetchEnum salesOrderStatusFetchEnum, int opportunityId, bool useConnector);
        /// <summary>
        /// The overloads differ in what they return: the one above gives QuotationDTO items
        /// filtered by status and opportunity id, while this one gives OrderDTO rows from browse
        /// arguments with an asSalesOrders flag.
        /// </summary>
        List<OrderDTO> GetSalesQuotes(Finance.Types.Browse.QuotationsDataServiceArgs dataArgs, bool asSalesOrders);
        void DeleteItemLines(SalesOrderDTOBase orderDTOBase);
        SOPSetting GetSOPSetting(ICacheManager cacheManager);    
    }
}
