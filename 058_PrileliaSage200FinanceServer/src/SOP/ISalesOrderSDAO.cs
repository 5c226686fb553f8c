/*
 * Sales order access adds browsing and fetching by document number or by customer document number
 * to the shared SOP base. A generic two-way value converter contract is declared alongside it.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.OrderProcessing;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;

namespace Prilelia.Sage200.Finance.Server.SOP
{
    public interface ISalesOrderSDAO : ISOPDAOBase
	{
		List<OrderDTO> GetSalesOrders(Finance.Types.Browse.OrderDataServiceArgs dataArgs);
		OrderDTO GetSalesOrder(string documentNo);
		OrderDTO GetSalesOrder(string documentNo, bool preserveSageObj, bool headerOnly);

		/// <summary>
		/// Needs both the customer's document number and the customer id, and returns the header
		/// SalesOrderDTO type rather than OrderDTO.
		/// </summary>
		List<Types.SalesOrder.Header.SalesOrderDTO> GetSalesOrdersByCustomerDocumentNo(string customerDocumentNumber, string customerId);
	}

    public interface IValueConverter<TFrom,TTo> {
        TTo Convert(TFrom obj);
        TFrom Convert(TTo obj);
    }
}
