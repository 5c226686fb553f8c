/*
 * Extends the Sage200 browse-object parameters with settable browses for delivery address sheets:
 * tax codes, country, VAT country and customers.
 */
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.CustomerDeliveryAddress.Browses;

namespace Prilelia.Excelerator.Sage200.CustomerDeliveryAddress
{
	public interface ICustomerDeliveryAddressAddBrowseObjectsParams : IS200AddBrowseObjectsParams
	{
		TaxCodesBrowseBase TaxCodesBrowse { get; set; }

		CountryBrowse CountryBrowse { get; set; }

		VATCountryCodeBrowse VatCountryCodeBrowse { get; set; }

		/// <summary>
		/// Both Browses namespaces are imported and each holds a CustomersBrowse, so the full name
		/// picks the Sage200.Browses one.
		/// </summary>
		global::Prilelia.Excelerator.Sage200.Browses.CustomersBrowse CustomersBrowse { get; set; }
	}
}
