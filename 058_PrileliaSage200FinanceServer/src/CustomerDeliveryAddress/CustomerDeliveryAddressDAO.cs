/*
 * Reads a customer's delivery addresses from Sage and maps them into a CustomerDeliveryAddressDTO.
 * The customer is resolved through the customer DAO first. Its addresses are then queried by
 * customer key and copied one item each. GetKey supplies the account number used as the key for
 * CustomerView records.
 */
using System;
using System.Collections.Generic;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Types.DAO;
using Sage.MMS.View.Data.SalesLedger;

namespace Prilelia.Sage200.Finance.Server.CustomerDeliveryAddress
{
    using Prilelia.Sage200.Finance.Server.SalesLedger;
    using Prilelia.Sage200.Finance.Server.Types.CustomerDeliveryAddress;
    using Prilelia.Sage200.Server.Core;

    using Sage.Accounting.Common;
    using Sage.Accounting.SalesLedger;
    using Sage.Accounting.SOP;
    using Sage.Accounting.TradeLedger;
    using Sage.ObjectStore;

    public class CustomerDeliveryAddressDAO : SageDAOBase, ICustomerDeliveryAddressDAO
    {
        private readonly ICustomerDAO _customerDAO;
        /// <summary>
        /// The customer DAO is required because every address lookup starts from it.
        /// </summary>
        public CustomerDeliveryAddressDAO(IDAOServiceAggregate daoServiceAggregate, ICustomerDAO customerDAO) : base(daoServiceAggregate)
        {
            _customerDAO = customerDAO ?? throw new ArgumentNullException(nameof(customerDAO));
        }

        public List<object> CustomerDeliveryAddressByFieldsAsObjects(BrowseGetDataArgs dataArgs)
        {
            return null;
        }

        public CustomerDeliveryAddressDTO GetCustomerDeliveryAddressDetails(string accountReference)
        {
            // An unknown reference throws an Exception whose message ends with the reference.
            var customer = _customerDAO.GetCustomerData(accountReference);
            if (customer == null)
            {
                throw new Exception("Invalid customer code" + accountReference);
            }
            var commonCust = new CustDeliveryAddresses();
            // The filter compares CustomerDbKey with the customer object, limiting the collection
            // to that customer's addresses.
            commonCust.Query.Filters.Add(new Filter("CustomerDbKey", customer));
            var customerDelivary = new CustomerDeliveryAddressDTO
            {
                AccountName = customer.Name,
                AccountReference = customer.Reference,
                ShortName = customer.ShortName
            };
            foreach (CustDeliveryAddress item in commonCust)
            {
                var itemRecord = new CustomerDeliveryAddressItemDTO();
                // Index is the one-based position in the collection, so the first address gets 1.
                itemRecord.Index = commonCust.IndexOf(item) + 1;
                itemRecord.Description = item.Description;
                itemRecord.PostalName = item.PostalName;
                itemRecord.AddressLine1 = item.AddressLine1;
                itemRecord.AddressLine2 = item.AddressLine2;
                itemRecord.AddressLine3 = item.AddressLine3;
                itemRecord.AddressLine4 = item.AddressLine4;
                itemRecord.AddressLine4 = item.AddressLine4;
                itemRecord.City = item.City;
                itemRecord.County = item.County;
                itemRecord.Contact = item.Contact;
                itemRecord.DeliveryPostcode = item.PostCode;
                itemRecord.Country = item.AddressCountryCode.Code;
                itemRecord.Telephone = item.TelephoneNo;
                itemRecord.Fax = item.FaxNo;
                itemRecord.Email = item.EmailAddress;
                itemRecord.TaxNumber = item.TaxNo;
                itemRecord.TaxCode = item.TaxCode.Code.ToString();
                itemRecord.CountryCode = item.CountryCode.Code;
                // The default flag is written as the text Y or N rather than a bool.
                itemRecord.IsDefault = item.ThisIsDefaultAddress ? "Y" : "N";
                customerDelivary.CustomerDeliveryAddressItemList.Add(itemRecord);
            }

            return customerDelivary;
        }

        /// <summary>
        /// The argument is cast to CustomerView, so any other object type throws
        /// InvalidCastException. The key is its CustomerAccountNumber.
        /// </summary>
        protected override object GetKey(object customer)
        {
            return ((CustomerView)customer).CustomerAccountNumber;
        }
    }
}
