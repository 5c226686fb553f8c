/*
 * Declares the invoice data access on top of the shared sales order contracts: a field-level
 * browse that returns rows as objects, a single-document lookup from a DTO, and full invoice DTO
 * loading for a list of requested codes.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.OrderProcessing;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.SOP;

namespace Prilelia.Sage200.Invoicing.Server
{
    public interface IInvoicingSDAO : ISOPDAOBase, IOrderSDAO, ISageBaseDAO
    {
        List<object> GetInvoicesByFields(BrowseGetDataArgs dataArgs);
        SOPOrderReturn GetInvoice(SalesOrderDTOBase document);
        List<Finance.Server.Types.OrderProcessing.Header.OrderDTO> GetInvoices(BrowseGetDataArgs dataArgs);
    }
}
