/*
 * Wires lookup lists into the spreadsheet metadata for customer delivery address fields. The
 * constructor takes four lookup lists from a parameter aggregate, and each must be present.
 * AddBrowseObjects then finds the metadata field for each mapped column and attaches a factory
 * that returns the matching lookup list. The factories only run when a field's lookup is
 * requested. The AccountReference field acts as a marker, so repeated calls on the same metadata
 * list make no further changes.
 */
using System;
using System.Collections.Generic;
using Autofac.Extras.AggregateService;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.CustomerDeliveryAddress.Browses;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.Sage200.Types;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.CustomerDeliveryAddress;

namespace Prilelia.Excelerator.Sage200.CustomerDeliveryAddress
{
    /// <summary>
    /// Keeps the four lookup lists for the life of the instance, so every factory created in
    /// AddBrowseObjects returns the same object.
    /// </summary>
    public class CustomerDeliveryAddressAddBrowseObjects : S200AddBrowseObjectsBase
    {

        private readonly TaxCodesBrowseBase _taxCodesBrowse;
        private readonly CountryBrowse _countryBrowse;
        private readonly VATCountryCodeBrowse _vatCountryCodeBrowse;
        private readonly Prilelia.Excelerator.Sage200.Browses.CustomersBrowse _customersBrowse;
        public CustomerDeliveryAddressAddBrowseObjects(ICustomerDeliveryAddressAddBrowseObjectsParams customerDeliveryAddBrowseObjectsParams)
            : base(customerDeliveryAddBrowseObjectsParams)
           
        {

            // This check runs after the base constructor has already received the argument, so it
            // only guards the property reads below.
            if (customerDeliveryAddBrowseObjectsParams == null)
            {
                throw new ArgumentNullException(nameof(customerDeliveryAddBrowseObjectsParams));
            }

            // nameof on a member access gives only the last identifier, so the exception names the
            // bare property, such as "TaxCodesBrowse".
            _taxCodesBrowse = customerDeliveryAddBrowseObjectsParams.TaxCodesBrowse ?? throw new ArgumentNullException(nameof(customerDeliveryAddBrowseObjectsParams.TaxCodesBrowse));
            _countryBrowse = customerDeliveryAddBrowseObjectsParams.CountryBrowse ?? throw new ArgumentNullException(nameof(CountryBrowse));
            _vatCountryCodeBrowse = customerDeliveryAddBrowseObjectsParams.VatCountryCodeBrowse ?? throw new ArgumentNullException(nameof(customerDeliveryAddBrowseObjectsParams.VatCountryCodeBrowse));
            _customersBrowse = customerDeliveryAddBrowseObjectsParams.CustomersBrowse ?? throw new ArgumentNullException(nameof(customerDeliveryAddBrowseObjectsParams.CustomersBrowse));
        }

        /// <summary>
        /// Account reference, country, tax code, country code and default flag each get a factory
        /// rather than a browse instance, so no lookup is built until a field needs it.
        /// </summary>
        public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
            //Finding the List, do not add again
            if (FindItem<CustomerDeliveryAddressDTO>(x => x.AccountReference, exMetaDataList).BrowseObject != null)
            {
                // A non-null BrowseObject on AccountReference means an earlier call already did
                // this setup, so nothing is overwritten.
                return;
            }

            // The account reference is the only mapping on the header DTO; the other four lookups
            // belong to the per-address item DTO.
            FindItem<CustomerDeliveryAddressDTO>(x => x.AccountReference, exMetaDataList).BrowseObjectFunc = () => (IBrowse)_customersBrowse;
            FindItem<CustomerDeliveryAddressItemDTO>(x => x.Country, exMetaDataList).BrowseObjectFunc = () => (IBrowse)_countryBrowse;
            FindItem<CustomerDeliveryAddressItemDTO>(x => x.TaxCode, exMetaDataList).BrowseObjectFunc = () => (IBrowse)_taxCodesBrowse;
            FindItem<CustomerDeliveryAddressItemDTO>(x => x.CountryCode, exMetaDataList).BrowseObjectFunc = () => (IBrowse)_vatCountryCodeBrowse;
            // The yes/no lookup comes from the base class and is not passed in through the
            // constructor.
            FindItem<CustomerDeliveryAddressItemDTO>(x => x.IsDefault, exMetaDataList).BrowseObjectFunc = () => YesNoBrowse;


        }
    }
}
