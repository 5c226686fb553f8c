/*
 * Groups the browse instances a customer screen uses by combining the trader, master and S200
 * browse-parameter contracts for CustomerDTO, then adding one settable property for each customer
 * browse class.
 */
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Customers.Browses;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;

namespace Prilelia.Excelerator.Sage200.Customers
{
	public interface ICustomerAddBrowseObjectsParams :
		ITraderAddBrowseObjectsParams< CustomerDTO>,
        IMasterAddBrowseObjectsParams< CustomerDTO>,
		IS200AddBrowseObjectsParams
	{
		/// <summary>
		/// Implementers hold these as settable references, one per customer browse type.
		/// </summary>
		FinanceCharges FinanceChargesBrowse { get; set; }

		HeadOfficeStatuses HeadOfficeStatusesBrowse { get; set; }

		Browses.PriceBands PriceBandsBrowse { get; set; }
		HeadOfficeAccounts HeadOfficeAccountsBrowse { get; set; }
		OrderValueDiscounts OrderValueDiscountsBrowse { get; set; }
		StatementLayouts StatementLayoutsBrowse { get; set; }
		SalesInvoiceLayouts SaleInvoiceLayoutsBrowse { get; set; }
		CreditNoteLayouts CreditNoteLayoutsBrowse { get; set; }
		DiscountGroups DiscountGroupsBrowse { get; set; }
	}
}
