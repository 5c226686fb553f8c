using System.Collections.Generic;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.OrderProcessing;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.SOP;

namespace Prilelia.Sage200.SalesOrder.Server
{
    /// <summary>Data access for sales returns</summary>
    public interface ISalesOrderReturnSDAO : ISOPDAOBase, IOrderSDAO, ISageBaseDAO
    {
        /// <summary>Fetch sales returns with lines</summary>
        /// <returns>
        /// A list <br />
        /// <see cref="OrderDTO"></see> <br /> defining the sales returns.
        /// </returns>
        /// <param name="dataArgs">parameters for data retrieval</param>
        List<OrderDTO> GetSalesReturns(OrderDataServiceArgs dataArgs);

        /// <summary>Find a sales order return by document number.</summary>
        /// <returns>
        /// The order with <br /> the given document number from data service or null if none found.
        /// </returns>
        /// <param name="documentNo">The document no.</param>
        SOPOrderReturn FindSalesOrderReturn(string documentNo);

        /// <summary>Fetch sales order for sales returns with lines</summary>
        /// <returns>
        /// A list <br />
        /// <see cref="OrderDTO"></see> <br /> defining the sales orders as returns.
        /// </returns>
        /// <param name="dataArgs">parameters for data retrieval</param>
        List<OrderDTO> GetSalesOrdersAsReturns(OrderDataServiceArgs dataArgs);
    }

}
