/*
 * Validates one delivery address line and builds or updates the CustDeliveryAddress that the save
 * step will write. It requires a description, then finds an existing address through the account's
 * index map or creates one defaulted from the customer. It then applies the tax code, the address
 * country, the VAT country and the text fields, in that order. The first step that fails adds a
 * message and returns false; on success the Sage object is attached to the line and the account's
 * IsSaved flag is set from its dirty state.
 */
using System;
using System.Linq;
using Prilelia.API.Types;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Types.CustomerDeliveryAddress;
using Prilelia.Sage200.Server.Validation;
using static Sage.Accounting.Application;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.SOP;
using Sage.Accounting.SystemManager;
using Sage.Accounting.TaxModule;

namespace Prilelia.Sage200.CustomerDeliveryAddress.Server.Validation
{
    public class CustomerDeliveryAddressValidator : DTOValidatorBase<CustomerDeliveryAddressItemDTO>
    {
        /// <summary>
        /// Looks up tax codes by their code string.
        /// </summary>
        private ITaxCodesAndTypesSDAO _taxAndTypeSDAO;
        private ICountrySDAO _countrySDAO;

        public CustomerDeliveryAddressValidator(ITaxCodesAndTypesSDAO taxAndTypeSDAO,
                                                ICountrySDAO countrySDAO)
        {
            Ensure.IsNotNull(nameof(taxAndTypeSDAO), taxAndTypeSDAO);
            Ensure.IsNotNull(nameof(countrySDAO), countrySDAO);

            _taxAndTypeSDAO = taxAndTypeSDAO; 
            _countrySDAO = countrySDAO;
        }


        protected override bool InternalValidate(CustomerDeliveryAddressItemDTO objectToValidate)
        {
            // A blank or whitespace description fails before any Sage object is touched, and the
            // message names the account, not the line.
            if (string.IsNullOrWhiteSpace(objectToValidate.Description))
            {
                AddMessage("CustomerDeliveryAddressValidator.MissingDescription",
                           objectToValidate.DeliveryAddressDTO.AccountReference);

                return false;
            }

            object objCustomerDelAddress = null;
            // A null Index skips the lookup and always leads to a new address. Otherwise the index
            // keys DescriptionSageMapping: with {2: existing}, Index 2 updates that address and
            // Index 5 creates a new one.
            if (objectToValidate.Index != null)
            {
                objectToValidate.DeliveryAddressDTO.DescriptionSageMapping.TryGetValue((int)objectToValidate.Index, out objCustomerDelAddress);
            }

            var sopDeliveryAddress = (CustDeliveryAddress)objCustomerDelAddress;

            if (sopDeliveryAddress == null)
            {
                // The customer comes from the account DTO's SageObject, which must already hold a
                // Customer; a null there throws at the TaxRegistrationCode read below.
                var customer = (Customer)objectToValidate.DeliveryAddressDTO.SageObject;
                var newDeliveryAddress = new CustDeliveryAddress();
                newDeliveryAddress.Customer = (Customer)objectToValidate.DeliveryAddressDTO.SageObject;
                newDeliveryAddress.Description = objectToValidate.Description;
                // The new address takes the customer's tax number and tax code, and the customer's
                // country for both country fields. The steps below replace these defaults only
                // where the line supplies a value.
                newDeliveryAddress.TaxNo = customer.TaxRegistrationCode;
                newDeliveryAddress.TaxCode = customer.DefaultTaxCode;
                newDeliveryAddress.CountryCode = customer.CountryCode;
                newDeliveryAddress.AddressCountryCode = customer.CountryCode;


                sopDeliveryAddress = newDeliveryAddress;
            }

            // Steps run in this order and stop at the first failure. Changes already made to an
            // existing address are not undone, and the object is not attached to the line.
            if (!PopulateTaxCode(objectToValidate, sopDeliveryAddress))
            {
                return false;
            }

            if (!PopulateCountryCode(objectToValidate, sopDeliveryAddress,"AddressCountryCode"))
            {
                return false;
            }
            if (!PopulateCountryCode(objectToValidate, sopDeliveryAddress, "VATCountryCode"))
            {
                return false;
            }

            if (!PopulateAddress(objectToValidate, sopDeliveryAddress))
            {
                return false;
            }

            // The save step casts this value back to CustDeliveryAddress.
            objectToValidate.SageObject = sopDeliveryAddress;

            // Every line of the account writes this same flag, so after the loop it reflects the
            // last line validated.
            objectToValidate.DeliveryAddressDTO.IsSaved = sopDeliveryAddress.IsDirty;

            return true;
        }

        private bool PopulateAddress(CustomerDeliveryAddressItemDTO objectToValidate, CustDeliveryAddress sopDeliveryAddress )
        {
            // A null field leaves the stored value as it is, while an empty string is not null and
            // overwrites it. Values equal to the stored ones are not assigned, and this method
            // always returns true.
            if (objectToValidate.Description != null && objectToValidate.Description != sopDeliveryAddress.Description)
            {
                sopDeliveryAddress.Description = objectToValidate.Description;
            }
            if (objectToValidate.PostalName != null && objectToValidate.PostalName != sopDeliveryAddress.PostalName)
            {
                sopDeliveryAddress.PostalName = objectToValidate.PostalName;
            }
            if (objectToValidate.AddressLine1 != null && objectToValidate.AddressLine1 != sopDeliveryAddress.AddressLine1)
            {
                    sopDeliveryAddress.AddressLine1 = objectToValidate.AddressLine1;
            }
            if (objectToValidate.AddressLine2 != null && objectToValidate.AddressLine2 != sopDeliveryAddress.AddressLine2)
            {
                    
                sopDeliveryAddress.AddressLine2 = objectToValidate.AddressLine2;
              }
            if (objectToValidate.AddressLine3 != null && objectToValidate.AddressLine3 != sopDeliveryAddress.AddressLine3)
            {
                sopDeliveryAddress.AddressLine3 = objectToValidate.AddressLine3;
            }
            if (objectToValidate.AddressLine4 != null && objectToValidate.AddressLine4 != sopDeliveryAddress.AddressLine4)
            {
                sopDeliveryAddress.AddressLine4 = objectToValidate.AddressLine4;
            }            
            if (objectToValidate.City != null && objectToValidate.City != sopDeliveryAddress.City)
            {
                sopDeliveryAddress.City = objectToValidate.City;
            }
            if (objectToValidate.County != null && objectToValidate.County != sopDeliveryAddress.County)
            {
                sopDeliveryAddress.County = objectToValidate.County;
            }
            // DeliveryPostcode, Email, Telephone and Fax map to PostCode, EmailAddress,
            // TelephoneNo and FaxNo.
            if (objectToValidate.DeliveryPostcode != null && objectToValidate.DeliveryPostcode != sopDeliveryAddress.PostCode)
            {
                sopDeliveryAddress.PostCode = objectToValidate.DeliveryPostcode;
            }            
            if (objectToValidate.Contact != null && objectToValidate.Contact != sopDeliveryAddress.Contact)
            {
                sopDeliveryAddress.Contact = objectToValidate.Contact;
            }            
            if (objectToValidate.Email != null && objectToValidate.Email != sopDeliveryAddress.EmailAddress)
            {
                sopDeliveryAddress.EmailAddress = objectToValidate.Email;
            }   
            if (objectToValidate.Telephone != null && objectToValidate.Telephone != sopDeliveryAddress.TelephoneNo)
            {
                sopDeliveryAddress.TelephoneNo = objectToValidate.Telephone;
            } 
            // A supplied TaxNumber replaces the customer's tax registration code copied onto new
            // addresses.
            if (objectToValidate.TaxNumber != null && objectToValidate.TaxNumber != sopDeliveryAddress.TaxNo)
            {
                sopDeliveryAddress.TaxNo = objectToValidate.TaxNumber;
            }
            if (objectToValidate.Fax != null && objectToValidate.Fax != sopDeliveryAddress.FaxNo)
            {
                sopDeliveryAddress.FaxNo = objectToValidate.Fax;
            }

            return true;

        }

        private bool PopulateTaxCode(CustomerDeliveryAddressItemDTO addressItemDTO, CustDeliveryAddress custDeliveryAddress)
        {
            // A blank tax code keeps the address's current or defaulted code and passes.
            if (string.IsNullOrWhiteSpace(addressItemDTO.TaxCode))
            {
                return true;
            }

            TaxCode taxCode = _taxAndTypeSDAO.GetTaxCode(addressItemDTO.TaxCode);

            // An unknown code adds InvalidTaxCode with the code as given and fails the line.
            if (taxCode == null)
            {
                AddMessage("CustomerDeliveryAddressValidator.InvalidTaxCode",
                           addressItemDTO.TaxCode);

                return false;
            }

            custDeliveryAddress.TaxCode = taxCode;

            return true;
        }

       private bool PopulateCountryCode(CustomerDeliveryAddressItemDTO objectToValidate, CustDeliveryAddress custDeliveryAddress, string source)
        {

            CountryCode countryCode = null;
            // The address country is looked up from Country (the "Country Code" column) and the
            // VAT country from CountryCode; either blank keeps the current value.
            if (source is "AddressCountryCode")
            {
                if(string.IsNullOrWhiteSpace(objectToValidate.Country)) 
                {
                    return true;
                }
            }
            else if (source is "VATCountryCode")
            {
                if (string.IsNullOrWhiteSpace(objectToValidate.CountryCode))
                {
                    return true;
                }
            }
            // Only the two expected source strings are handled: any other value skips both blank
            // checks, looks up CountryCode, and assigns nothing.
            string sourceToCountryCode = source == "AddressCountryCode" ? objectToValidate.Country : objectToValidate.CountryCode;
            countryCode = _countrySDAO.GetCounty(sourceToCountryCode);

            // An unknown country adds InvalidCountryCode carrying the DTO value that was looked
            // up.
            if (countryCode == null)
            {
                AddMessage("CustomerDeliveryAddressValidator.InvalidCountryCode",
                           source == "AddressCountryCode" ? objectToValidate.Country : objectToValidate.CountryCode);

                return false;
            }

            // The DTO's Country fills AddressCountryCode, while its CountryCode fills the Sage
            // CountryCode used as the VAT country.
            if (source is "AddressCountryCode")
            {
                custDeliveryAddress.AddressCountryCode = countryCode;
            }
            else if (source is "VATCountryCode")
            {
                custDeliveryAddress.CountryCode = countryCode;
            }

            return true;
        }



    }
} 
