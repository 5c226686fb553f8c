/*
 * Reads Sage 200 sales-ledger customers and turns them into browse DTOs, full customer DTOs or
 * per-row object lists for field-selected browsing. Simple browse lists come from sorted
 * CustomerViews queries mapped by CreateCustomerFromSageCustomer. Field-selected browsing builds a
 * CustomerViews query from the requested names and hands it to the inherited ProcessSelectedCodes
 * or ProcessLargeDataSet, with CreateResultSet mapping each row. Full DTOs are filled through
 * overrides of TraderDAO hooks (PopulateExtra, PopulateMemo, PopulateAttachment). The Find methods
 * turn names from callers into Sage enum values or persistent objects. The base currency symbol is
 * cached on the instance after its first lookup.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.PriceBook;
using Prilelia.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Server.Master;
using Prilelia.Sage200.Finance.Server.Trader;
using Sage.ObjectStore;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
using Sage.Common.DataAccess;
using Sage.Accounting;
using Sage.Accounting.Common;
using Sage.Accounting.PriceBook;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.SystemManager;
using Sage.Accounting.TradeLedger;
using Prilelia.Sage200.Types.DAO;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;

using Sage.Common.Data;
using Prilelia.Sage200.Server.Utility;
using Sage.Accounting.PersistentObjects;
using Sage.Accounting.Financials;
using Microsoft.VisualBasic.CompilerServices;
using Sage.MMS.View.Data.SalesLedger;
using Sage.MMS.View.Data.SystemManager;
using CustomerDiscountGrp = Prilelia.Sage200.Finance.Server.Types.CustomerDiscountGrp;
using StockItemDiscount = Prilelia.Sage200.Finance.Server.Types.StockItemDiscount;
using Discount = Prilelia.Sage200.Finance.Server.Types.Discount;
using StockQuantityBreakDiscount = Prilelia.Sage200.Finance.Server.Types.StockQuantityBreakDiscount;
using TraderDTO = Prilelia.Sage200.Finance.Server.Types.TraderDTO;
using DocumentTypeEnum = Prilelia.Sage200.Finance.Types.DocumentTypeEnum;

namespace Prilelia.Sage200.Finance.Server.SalesLedger
{
    /// <summary>
    /// Customer-specific DAO layered on TraderDAO; the overrides at the end supply the entity class
    /// name, the object fetch by code and an empty collection for the base class.
    /// </summary>
    public class CustomerDAO : Prilelia.Sage200.Finance.Server.TraderDAO<CustomerDTO>, ICustomerDAO, Prilelia.Sage200.Finance.Server.Master.IMasterDAO<CustomerDTO>
    {

        /// <summary>
        /// Maps each known column name to its position in a requested field list, so a result array
        /// can be filled by position instead of by repeated name searches.
        /// </summary>
        private class MetadataOffsets
        {

            /// <summary>
            /// Index of the CustomerSchema.Reference column in the requested list; like every
            /// offset here it is -1 when the column was not requested.
            /// </summary>
            public int AccNum { get; set; }

            public int AccountType { get; set; }

            public int AccName { get; set; } = -1;

            public int ShortName { get; set; } = -1;

            public int Address1 { get; set; } = -1;

            public int Address2 { get; set; } = -1;

            public int Address3 { get; set; } = -1;

            public int Address4 { get; set; } = -1;

            public int Postcode { get; set; } = -1;

            public int County { get; set; } = -1;

            public int CountryCode { get; set; } = -1;

            public int CountryName { get; set; } = -1;

            public int City { get; set; } = -1;

            public int ContactFirstName { get; set; } = -1;

            public int ContactMiddleName { get; set; } = -1;

            public int ContactLastName { get; set; } = -1;

            public int ContactEmailAddress { get; set; } = -1;

            public int ContactTelephone { get; set; } = -1;

            public int Contact1FirstName { get; set; } = -1;

            public int Contact1MiddleName { get; set; } = -1;

            public int Contact1LastName { get; set; } = -1;

            public int Contact1Telephone { get; set; } = -1;

            public int Contact1TelephoneArea { get; set; } = -1;

            public int ContactName { get; set; } = -1;

            public int PriceBand { get; set; } = -1;
            public int DefaultTaxCode { get; set; } = -1;
            public int PaymentTermsBasis { get; set; } = -1;
            public int CurrencyCode { get; set; } = -1;
            public int CurrencySymbol { get; set; } = -1;

            /// <summary>
            /// Offsets are final as soon as the object is built, so the field list passed here must
            /// be the same list, in the same order, as the one later used to size and fill the
            /// result array.
            /// </summary>
            public MetadataOffsets(List<string> fields)
            {
                SetOffsets(fields);
            }

            /// <summary>
            /// FindIndex uses exact, case-sensitive matching and returns the first hit, so a name
            /// requested twice only has its first slot recorded. Example: fields ["Name",
            /// "PostCode"] gives AccName 0, Postcode 1 and -1 for every other offset.
            /// </summary>
            public void SetOffsets(List<string> fields)
            {
                AccNum = fields.FindIndex(x => x == Prilelia.Sage200.Finance.Server.Types.BrowseSchema.CustomerSchema.Reference);
                AccName = fields.FindIndex(x => x == "Name");
                AccountType = fields.FindIndex(x => x == "AccountType");
                ShortName = fields.FindIndex(x => x == "ShortName");
                Address1 = fields.FindIndex(x => x == "AddressLine1");
                Address2 = fields.FindIndex(x => x == "AddressLine2");
                Address3 = fields.FindIndex(x => x == "AddressLine3");
                Address4 = fields.FindIndex(x => x == "AddressLine4");
                Postcode = fields.FindIndex(x => x == "PostCode");
                County = fields.FindIndex(x => x == "County");
                CountryCode = fields.FindIndex(x => x == "CountryCode");
                CountryName = fields.FindIndex(x => x == "CountryName");
                City = fields.FindIndex(x => x == "City");

                ContactName = fields.FindIndex(x => x == "ContactName");
                ContactFirstName = fields.FindIndex(x => x == "ContactFirstName");
                ContactMiddleName = fields.FindIndex(x => x == "ContactMiddleName");
                ContactLastName = fields.FindIndex(x => x == "ContactLastName");
                ContactTelephone = fields.FindIndex(x => x == "ContactTelephone");
                ContactEmailAddress = fields.FindIndex(x => x == "ContactEmailAddress");

                Contact1FirstName = fields.FindIndex(x => x == "Contact1FirstName");
                Contact1MiddleName = fields.FindIndex(x => x == "Contact1MiddleName");
                Contact1LastName = fields.FindIndex(x => x == "Contact1LastName");
                Contact1Telephone = fields.FindIndex(x => x == "Contact1Telephone");
                Contact1TelephoneArea = fields.FindIndex(x => x == "Contact1TelephoneArea");
                DefaultTaxCode = fields.FindIndex(x => x == "DefaultTaxCode");
                PriceBand = fields.FindIndex(x => x == "PriceBand");
                PaymentTermsBasis = fields.FindIndex(x => x == "PaymentTermsBasis");
                CurrencyCode = fields.FindIndex(x => x == "CurrencyCode");
                CurrencySymbol = fields.FindIndex(x => x == "CurrencySymbol");
            }
        }

        /// <summary>
        /// Column offsets handed to CreateFullResultSet by CreateResultSetNew.
        /// </summary>
        private MetadataOffsets _metadataOffsets = null;

        /// <summary>
        /// Cache for BaseCurrencySymbol; null or empty means the base currency has not been read
        /// yet.
        /// </summary>
        private string _baseCurrencySymbol = null;

        /// <summary>
        /// The CustomerDAO constructor.
        /// </summary>
        public CustomerDAO(IDAOServiceAggregate daoServiceAggregate, IModuleAccessCheck moduleAccessCheck)
            : base(daoServiceAggregate, moduleAccessCheck)
        {
        }

        /// <summary>
        /// Each view is sorted by account number and mapped by CreateCustomerFromSageCustomer, so
        /// the list keeps that order. With activeStatus false, or on Sage versions up to 19, every
        /// customer is returned whatever its status.
        /// </summary>
        public List<CustomerBrowseDTO> GetCustomers(bool activeStatus)
        {
            
            return GetViews(activeStatus).Cast<CustomerView>().Select(view =>
                {
                    return CreateCustomerFromSageCustomer(view);
                }).ToList();
        }

        /// <summary>
        ///     Fetching a list of customers with the specified fields
        /// </summary>
        /// <param name="dataArgs">a variable containing all the required parameters, including the fields</param>
        /// <returns>returns a list of objects containing the required fields and values</returns>
        public List<object> CustomerByFieldsAsObjects(BrowseGetDataArgs dataArgs)
        {
            // A request with no field names has nothing to map, so it is rejected before any query
            // is built.
            if (dataArgs.GetTheseFields == null || dataArgs.GetTheseFields.Count == 0)
            {
                throw new ArgumentException("No fields provided to CustomerByFieldsAsObjects");
            }
            Sage.MMS.View.Data.SalesLedger.CustomerViews customerViews1 = new Sage.MMS.View.Data.SalesLedger.CustomerViews();
            // Only names that are real CustomerView fields survive; unknown requested names get no
            // column and their result slots stay null.
            IEnumerable<Sage.ObjectStore.Field> source = new CustomerView().Fields.Where(f => dataArgs.GetTheseFields.Contains(f.Name));
            List<Sage.ObjectStore.Field> viewFields = source.ToList();

            #region workaround for missing fields - need to debug these views (when a view is not requested, the view will not populate)
            // The account number column is added even when not requested, because both the code
            // lookup and the sort below work on CustomerAccountNumber.
            if (viewFields.All(x => x.Name != "CustomerAccountNumber"))
            {
                customerViews1.Query.Columns.Add(new Column("CustomerAccountNumber"));
            }

            #endregion
            var fieldFuncMap = new Dictionary<Sage.ObjectStore.Field, Func<Sage.ObjectStore.Field, Sage.MMS.View.Data.SalesLedger.CustomerView, object>>();
            // Every surviving field becomes a query column, so the view returns only the requested
            // data plus the key columns.
            foreach (var f in viewFields)
            {
                fieldFuncMap.Add(f, Prilelia.Sage200.Server.Utility.ExtensionMethods.GetValueFromField);
                customerViews1.Query.Columns.Add(new Column(f));
            }
            customerViews1.Query.Columns.Add(new Column("SLCustomerAccountID"));//Always necessary for our mapping magic to work

            // When explicit codes are supplied, the query goes to the inherited
            // ProcessSelectedCodes keyed on CustomerAccountNumber, and the sort and active-status
            // filter below are not applied on this path.
            if (dataArgs.GetTheseCodes != null)
            {
                return ProcessSelectedCodes(dataArgs, customerViews1, CreateResultSet, list => list[0].ToString(), dataArgs.GetTheseFields, "CustomerAccountNumber");
            }
            customerViews1.Query.Sorts.Add(new Sage.ObjectStore.Sort("CustomerAccountNumber"));

            // Plain BrowseGetDataArgs fail this cast and leave activeArgs null, so no status
            // filter is added for them.
            var activeArgs = dataArgs as ActiveBrowseGetDataArgs;
            // Only on Sage versions above 19, and only when the caller explicitly asked to exclude
            // inactive accounts, is the query limited to status ID 0.
            if (SageVersionProvider.SageVersion > 19 && activeArgs!=null && activeArgs.GetInactive==false) 
                customerViews1.Query.Filters.Add(new Sage.ObjectStore.Filter("SYSAccountStatusID", Sage.Common.Data.FilterOperator.Equal, 0));

            // The sorted, optionally filtered query is paged by the inherited ProcessLargeDataSet,
            // with CreateResultSet mapping each row.
            return ProcessLargeDataSet(dataArgs, customerViews1, CreateResultSet, dataArgs.GetTheseFields);
        }

        /// <summary>
        /// Builds one row in the order of the requested names: each view field is placed at the
        /// position of its name, then three computed contact columns are filled from the customer's
        /// first contact.
        /// </summary>
        private List<object> CreateResultSet(object view, List<string> fields)
        {
            //Direct mapping from view to dto (just name of field); includes workaround for missing mapper
            var moView = (MetaDataObject)view;
            // The array has one slot more than the requested fields; the last slot is never
            // written here and stays null. Example: fields ["Name", "ContactRole"] yields three
            // entries.
            object[] responseObj = new object[fields.Count + 1];
            foreach (Sage.ObjectStore.Field fld in moView.Fields)
            {
                // Null names on either side compare as empty strings, so a null field name never
                // causes an exception during the match.
                var index = fields.FindIndex(x => (x ?? "") == (fld.Name ?? ""));
                // Duplicate requested names only receive a value in their first position because
                // FindIndex stops at the first match.
                if (index >= 0) responseObj[index] = MappingFunction(fld, moView);
            }
            //Custom mappings: telephone area, telephone subscriber and contact role
            var customerView = (CustomerView)view;
            // These computed columns are written after the field loop, so they overwrite any value
            // it placed at the same position.
            var telephoneArea = fields.FindIndex(x => x == "Contact1.TelephoneArea");
            // Needs at least one contact with at least one telephone; otherwise the area code slot
            // is left as it was.
            if (telephoneArea >= 0 && customerView.Customer.Contacts.Count > 0 && customerView.Customer.Contacts[0].Telephones.Count > 0)
            {
                {
                    responseObj[telephoneArea] =
                        ((TraderContactValue)customerView.Customer.Contacts[0].Telephones[0]).ValueAreaCode;
                }
            }
            // The subscriber number comes from the first contact's default telephone and becomes
            // null when that contact has none.
            telephoneArea = fields.FindIndex(x => x == "Contact1.Telephone");
            if (telephoneArea >= 0 && customerView.Customer.Contacts.Count > 0)
            {
                {
                    responseObj[telephoneArea] =
                        ((TraderContact)customerView.Customer.Contacts[0]).DefaultTelephone?.ValueSubscriberNumber;
                }
            }
            // The role name is taken from the first role of the first contact, and only when that
            // contact has roles.
            telephoneArea = fields.FindIndex(x => x == "ContactRole");
            if (telephoneArea >= 0 && customerView.Customer.Contacts.Count > 0 && customerView.Customer.Contacts[0].ContactRoles.Count > 0)
            {
                {
                    responseObj[telephoneArea] = ((TraderContactRole)customerView.Customer.Contacts[0].ContactRoles[0]).RoleName;
                }
            }



            return responseObj.ToList();
        }
        /// <summary>
        /// Row mapper over full Customer objects that uses the stored offsets and the inherited
        /// MappingFunction for plain fields.
        /// </summary>
        private List<object> CreateResultSetNew(object view, List<string> fields)
        {
            return CreateFullResultSet(view, fields, _metadataOffsets,
                (f, view1) => { return MappingFunction(f, view1); });
        }

        /// <summary>
        /// Fills one row from a Customer object: plain fields are matched by actual column name,
        /// then the offsets write the reference, name, address and contact columns. The Customer is
        /// disposed before returning, so the caller must not use it afterwards.
        /// </summary>
        private List<object> CreateFullResultSet(object view, List<string> fields, MetadataOffsets offsets, Func<Sage.ObjectStore.Field, Sage.ObjectStore.IMetaDataObject, object> MappingFunc)
        {
            //Direct mapping from view to dto (just name of field); includes workaround for missing mapper
            var customer = (Customer)view;

            //allow for the primary key to be required
            object[] responseObj = new object[fields.Count + 1];
            // Each field whose actual column name appears in fields is mapped into that position;
            // later offset writes replace any value placed here.
            foreach (Sage.ObjectStore.Field fld in customer.Fields)
            {
                // Fields typed as plain System.Object are skipped and their slots remain null
                // unless an offset fills them.
                if (fld.Type.FullName == "System.Object") continue;
                if (fld.ActualColumnName == "PriceBand") continue;//avoid horrible error
                var index = fields.FindIndex(x => x == fld.ActualColumnName);
                if (index >= 0) responseObj[index] = MappingFunc(fld, customer);
            }



            // Reference, name and short name are read from the Customer properties and overwrite
            // any value from the field loop.
            if (offsets.AccNum >= 0) responseObj[offsets.AccNum] = customer.Reference;
            if (offsets.AccName >= 0) responseObj[offsets.AccName] = customer.Name;
            if (offsets.ShortName >= 0) responseObj[offsets.ShortName] = customer.ShortName;




            // MainAddress is fetched only when at least one address column was requested, so rows
            // without address columns avoid that extra lookup.
            if (offsets.Address1 >= 0 || offsets.Address2 >= 0 || offsets.Address3 >= 0 || offsets.Address4 >= 0 || offsets.Postcode >= 0 || offsets.CountryCode >= 0 || offsets.City >= 0 || offsets.County >= 0 || offsets.CountryName >= 0)
            {
                var address = (TraderAddress)customer.Fields["MainAddress"].GetObject();
                if (offsets.Address1 >= 0) responseObj[offsets.Address1] = address.AddressLine1;
                if (offsets.Address2 >= 0) responseObj[offsets.Address2] = address.AddressLine2;
                if (offsets.Address3 >= 0) responseObj[offsets.Address3] = address.AddressLine3;
                if (offsets.Address4 >= 0) responseObj[offsets.Address4] = address.AddressLine4;
                if (offsets.Postcode >= 0) responseObj[offsets.Postcode] = address.PostCode;
                if (offsets.City >= 0) responseObj[offsets.City] = address.City;
                if (offsets.County >= 0) responseObj[offsets.County] = address.County;
                // Country code and country name both come from the address's CountryCode object,
                // one using its Code and the other its Name.
                if (offsets.CountryCode >= 0) responseObj[offsets.CountryCode] = address.CountryCode.Code;
                if (offsets.CountryName >= 0) responseObj[offsets.CountryName] = address.CountryCode.Name;
            }

            // This test repeats the first, middle and last name offsets and includes
            // ContactName, so a request for ContactName alone also enters this block.
            if (offsets.ContactFirstName >= 0 || offsets.ContactLastName >= 0 || offsets.ContactMiddleName >= 0 || offsets.ContactTelephone >= 0 || offsets.ContactEmailAddress >= 0 || offsets.ContactFirstName >= 0 || offsets.ContactMiddleName >= 0 || offsets.ContactLastName >= 0 || offsets.ContactName >= 0)
            {
                // The default contact is looked up in a separate view, filtered to this customer's
                // account and to rows marked as default role (IsDefaultRole = 1).
                var defaultContacts = new PersistentSLCustomerContactDefaultsVws();
                defaultContacts.Query.Filters.Add(new Sage.ObjectStore.Filter("SLCustomerAccount", Sage.Common.Data.FilterOperator.Equal, customer.SLCustomerAccount));
                defaultContacts.Query.Filters.Add(new Sage.ObjectStore.Filter("IsDefaultRole", Sage.Common.Data.FilterOperator.Equal, 1));
                // The first matching default-role row is used; when no such row exists the
                // contact columns are left null.
                var defaultContact = defaultContacts.First;
                if (offsets.ContactTelephone >= 0) responseObj[offsets.ContactTelephone] = defaultContact?.DefaultTelephone;
                if (offsets.ContactEmailAddress >= 0) responseObj[offsets.ContactEmailAddress] = defaultContact?.DefaultEmail;
                if (offsets.ContactName >= 0) responseObj[offsets.ContactName] = defaultContact?.Contact;



                // The full contact record is fetched only when a name part was requested and a
                // default contact row exists; telephone, email and display name come straight from
                // the view row.
                if (defaultContact != null && (offsets.ContactFirstName >= 0 || offsets.ContactMiddleName >= 0 || offsets.ContactLastName >= 0))
                {
                    var contact = CustomerContactFactory.Factory.Fetch(defaultContact.SLCustomerContact);
                    if (offsets.ContactFirstName >= 0) responseObj[offsets.ContactFirstName] = contact.FirstName;
                    if (offsets.ContactMiddleName >= 0) responseObj[offsets.ContactMiddleName] = contact.MiddleName;
                    if (offsets.ContactLastName >= 0) responseObj[offsets.ContactLastName] = contact.LastName;
                    // Each fetched contact, the default contact row and the view collection are
                    // disposed as soon as their values have been copied.
                    contact.Dispose();
                }


                defaultContact?.Dispose();
                defaultContacts.Dispose();

            }
            //Contact1.FirstName
            if (offsets.Contact1FirstName >= 0 || offsets.Contact1MiddleName >= 0 || offsets.Contact1LastName >= 0 || offsets.Contact1Telephone >= 0 || offsets.Contact1TelephoneArea >= 0)
            {
                // Contact1 columns describe the first entry of the customer's own Contacts
                // collection, which is a separate source from the default-role contact above.
                var persons = customer.Contacts;
                // With no contacts, person is null and the requested Contact1 name slots become
                // null.
                var person = persons.First;
                if (offsets.Contact1FirstName >= 0) responseObj[offsets.Contact1FirstName] = person?.FirstName;
                if (offsets.Contact1LastName >= 0) responseObj[offsets.Contact1LastName] = person?.LastName;
                if (offsets.Contact1MiddleName >= 0) responseObj[offsets.Contact1MiddleName] = person?.MiddleName;
                // The area code and subscriber number both come from the first telephone of that
                // first contact and are null when it has no telephones.
                if (person != null && (offsets.Contact1Telephone >= 0 || offsets.Contact1TelephoneArea >= 0 || offsets.ContactTelephone >= 0))
                {
                    var telephones = person.Telephones;
                    var telephone = telephones.First;
                    if (offsets.Contact1Telephone >= 0)
                        responseObj[offsets.Contact1Telephone] = telephone?.ValueSubscriberNumber;
                    if (offsets.Contact1TelephoneArea >= 0)
                        responseObj[offsets.Contact1TelephoneArea] = telephone?.ValueAreaCode;
                }
                // The contacts collection is disposed once the Contact1 values have been copied.
                persons.Dispose();
            }


            // The customer passed in is disposed here, so the caller hands ownership of it to this
            // method.
            customer.Dispose();
            return responseObj.ToList();
        }

        /// <summary>
        /// Browse rows are keyed by account number; any argument that is not a CustomerView makes
        /// the cast throw.
        /// </summary>
        protected override object GetKey(object customer)
        {
            return ((CustomerView)customer).CustomerAccountNumber;
        }

        /// <summary>
        /// Builds the CustomerViews query used by GetCustomers, sorted by account number. When
        /// activeStatus is true and the Sage version is above 19 it is limited to status ID 0;
        /// otherwise no filter is added.
        /// </summary>
        private ViewCollection GetViews(bool activeStatus)
        {
            Sage.MMS.View.Data.SalesLedger.CustomerViews customerViews = new Sage.MMS.View.Data.SalesLedger.CustomerViews();
            customerViews.Query.Sorts.Add(new Sage.ObjectStore.Sort("CustomerAccountNumber"));
            if (SageVersionProvider.SageVersion > 19)
            {
                if (activeStatus == true)
                {
                    var filter = new Sage.ObjectStore.Filter("SYSAccountStatusID", Sage.Common.Data.FilterOperator.Equal, 0);
                    customerViews.Query.Filters.Add(filter);
                }
            }
            return customerViews;

        }

        /// <summary>
        /// Returns the first view whose account number equals the reference and throws when there
        /// is none, so callers must be ready for an exception rather than a null result.
        /// </summary>
        public CustomerBrowseDTO GetCustomer(string reference)
        {
            Sage.MMS.View.Data.SalesLedger.CustomerViews customerViews = new Sage.MMS.View.Data.SalesLedger.CustomerViews();
            customerViews.Query.Filters.Add(new Sage.ObjectStore.Filter("CustomerAccountNumber", reference));
            var customer = customerViews.First;
            if (customer == null)
            {
                throw new Exception("Customer reference not found");
            }
            return CreateCustomerFromSageCustomer(customer);
        }

        /// <summary>
        /// Reads the base currency symbol once per DAO instance and then returns the cached value;
        /// if the symbol is empty, the read is repeated on each call.
        /// </summary>
        private string BaseCurrencySymbol()
        {
            if (!string.IsNullOrEmpty(_baseCurrencySymbol))
            {
                return _baseCurrencySymbol;
            }
            var baseCurrency = FinancialCurrencyFactory.Factory.GetBaseCurrency();
            _baseCurrencySymbol = baseCurrency.Symbol;
            return _baseCurrencySymbol;

        }

        /// <summary>
        /// Maps a CustomerView to a browse DTO, working out the exchange rate and the available
        /// credit along the way.
        /// </summary>
        private CustomerBrowseDTO CreateCustomerFromSageCustomer(CustomerView sageCustomer)
        {
            // Rate used for customers whose currency symbol equals the base currency symbol.
            const int exchangeRate = 1;

            // OnHold is turned into a string by the Visual Basic conversion, so it holds "True" or
            // "False"; the settlement days are narrowed to short.
            var dto = new CustomerBrowseDTO()
            {
                AccountName = sageCustomer.CustomerAccountName,
                AccountReference = sageCustomer.CustomerAccountNumber,
                ShortName = sageCustomer.CustomerAccountShortName,
                CreditLimit = sageCustomer.CreditLimit,
                Balance = sageCustomer.AccountBalance,
                OnHold = Conversions.ToString(sageCustomer.AccountIsOnHold),
                ValueOfCurrentOrdersInSOP = sageCustomer.ValueOfCurrentOrdersInSOP,
                EarlySettlementDiscountPercent = sageCustomer.EarlySettlementDiscountPercent,
                EarlySettlementDiscountDays = (short)sageCustomer.DaysEarlySettlementDiscApplies,
                TaxCode = sageCustomer.DefaultTaxCode
            };
            // Foreign and base currency are told apart by their symbols, with null symbols
            // compared as empty strings.
            if ((sageCustomer.CurrencySymbol ?? "") != (BaseCurrencySymbol() ?? ""))
            {
                // The converter is run twice against the customer's own currency: first with the
                // customer account's rate type, then, after Reset, with the trading account's rate
                // type.
                var currencyConverter = CurrencyCoordinatorFactory.Factory.CreateNew();
                FinancialCurrency financialCurrency = sageCustomer.Customer.TradingAccount.Currency;
                currencyConverter.UserExchangeRateType = sageCustomer.Customer.CustomerAccount.ExchangeRateType;
                currencyConverter.CurrencyFrom = financialCurrency;
                currencyConverter.CurrencyTo = financialCurrency;
                currencyConverter.CalculateCurrencyRates();
                currencyConverter.Reset();
                currencyConverter.UserExchangeRateType = sageCustomer.Customer.TradingAccount.ExchangeRateType;
                currencyConverter.CurrencyFrom = financialCurrency;
                // Only the second calculation's rate is kept, rounded to 6 decimal places;
                // decimal.Round uses banker's rounding, so a value exactly halfway at the 7th
                // place rounds toward the even digit.
                dto.ExchangeRate = decimal.Round(currencyConverter.CalculateCurrencyRates().ExchangeRate, 6);
            }
            else
            {
                dto.ExchangeRate = exchangeRate;
            }
            dto.DefaultNominalCodeDTO.AccountReference = sageCustomer.DefaultNominalAccountNumber;
            dto.DefaultNominalCodeDTO.CostCentre = sageCustomer.DefaultNominalCostCentre;
            dto.DefaultNominalCodeDTO.Department = sageCustomer.DefaultNominalDepartment;
            // Available credit is the limit minus the balance, for example 5000 - 1200 = 3800; a
            // balance above the limit gives a negative figure.
            dto.AvailableCredit = sageCustomer.CreditLimit - sageCustomer.AccountBalance;
            dto.Telephone = sageCustomer.ContactTelephone;
            dto.Postcode = sageCustomer.PostCode;
            dto.AnalysisCode1 = sageCustomer.AnalysisCode1;
            dto.AnalysisCode2 = sageCustomer.AnalysisCode2;
            dto.AnalysisCode3 = sageCustomer.AnalysisCode3;
            dto.AnalysisCode4 = sageCustomer.AnalysisCode4;
            dto.AnalysisCode5 = sageCustomer.AnalysisCode5;
            dto.AnalysisCode6 = sageCustomer.AnalysisCode6;
            dto.AnalysisCode7 = sageCustomer.AnalysisCode7;
            dto.AnalysisCode8 = sageCustomer.AnalysisCode8;
            dto.AnalysisCode9 = sageCustomer.AnalysisCode9;
            dto.AnalysisCode10 = sageCustomer.AnalysisCode10;
            dto.AnalysisCode11 = sageCustomer.AnalysisCode11;
            dto.AnalysisCode12 = sageCustomer.AnalysisCode12;
            dto.AnalysisCode13 = sageCustomer.AnalysisCode13;
            dto.AnalysisCode14 = sageCustomer.AnalysisCode14;
            dto.AnalysisCode15 = sageCustomer.AnalysisCode15;
            dto.AnalysisCode16 = sageCustomer.AnalysisCode16;
            dto.AnalysisCode17 = sageCustomer.AnalysisCode17;
            dto.AnalysisCode18 = sageCustomer.AnalysisCode18;
            dto.AnalysisCode19 = sageCustomer.AnalysisCode19;
            dto.AnalysisCode20 = sageCustomer.AnalysisCode20;

            return dto;
        }

        /// <summary>
        /// Collects the stock item discounts of the customer's discount group, with either a flat
        /// rate or a list of quantity breaks for each.
        /// </summary>
        public CustomerDiscountGrp GetCustomerPromotions(string reference)
        {
            Sage.Accounting.SalesLedger.Customer sageCustomer = CustomerFactory.Factory.Fetch(reference);
            var customerDiscountGroupView = new CustomerDiscountGroups();
            // The groups are filtered on the customer's discount group key, so normally at most
            // one group matches.
            customerDiscountGroupView.Query.Filters.Add(new Sage.ObjectStore.Filter("CustomerDiscountGroup",sageCustomer.CustomerAccount.CustomerDiscountGroupDbKey));

            var customerDiscountGroupDTO = new CustomerDiscountGrp();
            // If no group matches, the DTO comes back with a null name and a null discount list;
            // if several matched, each pass replaces the name and the list, so the last one wins.
            foreach (Sage.Accounting.PriceBook.CustomerDiscountGroup view in customerDiscountGroupView)
            {
                customerDiscountGroupDTO.Name = view.Description;
                customerDiscountGroupDTO.StockItemDiscounts = new List<StockItemDiscount>();

                foreach (CustStockItemDiscount stockItemDiscount in view.StockItemDiscounts)
                {
                    StockItemDiscount stockItemDiscountDTO = new StockItemDiscount();
                    stockItemDiscountDTO.Discount = new Discount();
                    stockItemDiscountDTO.StockCode = stockItemDiscount.Discount.StockItem.Code;
                    stockItemDiscountDTO.Description = stockItemDiscount.Discount.StockItem.Name;
                    stockItemDiscountDTO.Discount.Name = stockItemDiscount.Discount.Name;
                    stockItemDiscountDTO.Discount.DiscountType = stockItemDiscount.Discount.DiscountType.ToString();
                    stockItemDiscountDTO.Discount.IsFlatRateUsed = stockItemDiscount.Discount.FlatRateUsed;
                    // The flat-rate flag decides which data is copied: either the single flat
                    // value, or the quantity breaks with FlatRateValue left unset.
                    if (stockItemDiscountDTO.Discount.IsFlatRateUsed)
                    {
                        stockItemDiscountDTO.Discount.FlatRateValue = stockItemDiscount.Discount.FlatRateValue;
                    }
                    else
                    {
                        // Each quantity break keeps its threshold together with its amount, value
                        // and percentage figures, in the order the Sage collection returns them.
                        stockItemDiscountDTO.Discount.StockQtyBreakDiscounts = new List<StockQuantityBreakDiscount>();
                        foreach (StockItemQtyDiscBreak stockQtyBreakDiscount in stockItemDiscount.Discount.QuantityBreaks)
                        {
                            StockQuantityBreakDiscount sotckQtyDiscTemp = new StockQuantityBreakDiscount();
                            sotckQtyDiscTemp.QtyMoreThan = stockQtyBreakDiscount.QuantityMoreThan;
                            sotckQtyDiscTemp.DiscountAmountValue = stockQtyBreakDiscount.DiscountAmountValue;
                            sotckQtyDiscTemp.DiscountValue = stockQtyBreakDiscount.DiscountValue;
                            sotckQtyDiscTemp.DiscountPercentValue = stockQtyBreakDiscount.DiscountPercentValue;
                            sotckQtyDiscTemp.DiscountValuePercentage = stockQtyBreakDiscount.DiscountValuePercentage;
                            stockItemDiscountDTO.Discount.StockQtyBreakDiscounts.Add(sotckQtyDiscTemp);
                        }
                    }
                    customerDiscountGroupDTO.StockItemDiscounts.Add(stockItemDiscountDTO);
                }
            }
            return customerDiscountGroupDTO;
        }

        /// <summary>
        /// Fetches the full Customer by reference through the Sage factory; GetSageObjectForCode
        /// uses it too.
        /// </summary>
        public Customer GetCustomerData(string reference)
        {
            return CustomerFactory.Factory.Fetch(reference);
        }

        /// <summary>
        /// Builds lightweight DTOs for head-office accounts that carry only the name, reference and
        /// short name.
        /// </summary>
        public List<CustomerBrowseDTO> GetHeadOfficeAccounts()
        {
            var headOffices = CustomersFactory.Factory.FetchHeadOffices();
            var heads = new List<CustomerBrowseDTO>();
            foreach (Customer head in headOffices)
            {
                heads.Add(new CustomerBrowseDTO { AccountName = head.Name, AccountReference = head.Reference, ShortName = head.ShortName });
            }
            return heads;
        }

        #region Find methods for LowLevelAPI methods


        /// <summary>
        ///     Uses native Sage methods to return the architectural Sage object directly from the persistence layer
        /// </summary>
        public PersistentCustomer FindPersistentCustomer(string accountNo)
        {
            // Queries the persistent customer store directly by exact account number and casts the
            // first result.
            var result = new PersistentCustomer();
            var q = new Query();
            q.Filters.Add(new Sage.ObjectStore.Filter("CustomerAccountNumber", accountNo));
            return (PersistentCustomer)result.Find(q).First;
        }
        #endregion

        /// <summary>
        /// Builds a full CustomerDTO with the inherited CreateDTOFromSageObject, passing null as
        /// its second argument.
        /// </summary>
        private CustomerDTO InternalPopulate(Customer customer)
        {
            return CreateDTOFromSageObject(customer, null);
        }

        /// <summary>
        /// Gives the generic base class a new, empty CustomerDTO to fill.
        /// </summary>
        protected override CustomerDTO CreateDtoInstance()
        {
            return new CustomerDTO();
        }

        /// <summary>
        /// Resolves the display name of a document layout by scanning the layout versions for the
        /// document type; returns an empty string when none has the same version ID.
        /// </summary>
        protected string GetLayoutName(DocumentTypeEnum enumValue, CustomerDocumentType value)
        {
            foreach (var layout in SYSDocumentLayoutVersionsFactory.Factory.Fetch(enumValue))
            {

                if (layout.SYSDocumentLayoutVersionID.Equals(value.SYSDocumentLayoutVersionID))
                {
                    return layout.Name;
                }
            }
            return string.Empty;
        }
        /// <summary>
        /// Parses a head-office status name case-insensitively and returns the boxed enum value, or
        /// null when parsing fails; as with Enum.TryParse generally, a numeric string also parses.
        /// </summary>
        public object FindHeadOfficeLayout(string name)
        {
            EnumHeadOfficeStatus st;
            if (Enum.TryParse(name, true, out st)) { return st; }
            return null;
        }

        /// <summary>
        /// The suffix is added before parsing, so a caller passes the short form, e.g. "X" is tried
        /// as "XStatementLayout"; this matches the short form PopulateExtra produces by stripping
        /// the same suffix.
        /// </summary>
        public object FindStatementLayout(string name)
        {
            StatementLayoutTypeEnum st;
            if (Enum.TryParse(name + "" + "StatementLayout", true, out st)) { return st; }
            return null;
        }

        /// <summary>
        /// Adds the TradingAccountType prefix before a case-insensitive parse, so callers pass only
        /// the part after it; returns null when no enum name matches.
        /// </summary>
        public object FindAccountType(string name)
        {

            EnumTradingAccountType st;
            if (Enum.TryParse("TradingAccountType" + name, true, out st)) { return st; }
            return null;
        }
        /// <summary>
        /// Adds the PaymentDueFrom prefix before a case-insensitive parse and returns null when the
        /// combined name is not an enum name.
        /// </summary>
        public object FindPaymentBasis(string name)
        {

            TraderPaymentDueFromEnum st;
            if (Enum.TryParse("PaymentDueFrom" + name, true, out st)) { return st; }
            return null;
        }

        /// <summary>
        /// Blank names give null without querying; other names are trimmed and matched exactly on
        /// the group Name.
        /// </summary>
        public CustomerDiscountGroup FindDiscountGroup(string discountGroupName)
        {
            if (string.IsNullOrWhiteSpace(discountGroupName))
            {
                return null;
            }
            var discountGroupView = new CustomerDiscountGroups();
            discountGroupView.Query.Filters.Add(new Sage.ObjectStore.Filter("Name", discountGroupName.Trim()));
            discountGroupView.Find();
            return discountGroupView.First;
        }

        /// <summary>
        /// Unlike the discount group and price band lookups, the name is used as passed, with no
        /// trimming and no blank check.
        /// </summary>
        public OrderValueDiscount FindOrderValueDiscount(string name)
        {
            var orderView = new OrderValueDiscounts();
            orderView.Query.Filters.Add(new Sage.ObjectStore.Filter("Name", name));
            orderView.Find();
            return orderView.First;
        }

        /// <summary>
        /// Same rules as FindDiscountGroup: blank names give null, and other names are trimmed
        /// before an exact Name match.
        /// </summary>
        public PriceBand FindPriceBand(string priceBandName)
        {
            if (!string.IsNullOrWhiteSpace(priceBandName))
            {
                var priceBandView = new PriceBands();
                priceBandView.Query.Filters.Add(new Sage.ObjectStore.Filter("Name", (priceBandName.Trim())));
                priceBandView.Find();
                return priceBandView.First;
            }
            return null;
        }

        /// <summary>
        /// analysisCodeIndex is 1-based. Example: with 3 mappings, index 4 returns false and index
        /// 3 checks mapping [2]; the value matches when it equals one of that analysis code's
        /// values, with null compared as empty.
        /// </summary>
        public bool ValidateAnalysisCode(Customer customer, int analysisCodeIndex, string analysisCodeValue)
        {
            if (customer.AnalysisCodeMappings.Count < analysisCodeIndex)
                return false;


            if (customer.AnalysisCodeMappings[analysisCodeIndex - 1].AnalysisCode.Values.Cast<AnalysisCodeValue>().Any(analysisCode => (analysisCode.Value ?? "") == (analysisCodeValue ?? "")))
                return true;

            return false;
        }

        /// <summary>
        /// A zero percentage yields the dummy finance charge; any other value must match an
        /// existing finance charge exactly, or the method returns null.
        /// </summary>
        public FinanceCharge FindFinanceCharge(decimal financeChargePercentage)
        {
            var dummyFinanceCharge = DummyFinanceChargeFactory.Factory.CreateNew();
            if (financeChargePercentage == decimal.Zero)
            {
                return dummyFinanceCharge;
            }
            var financeCharges = FinanceChargesFactory.Factory.CreateNew();
            financeCharges.Query.Filters.Add(new Sage.ObjectStore.Filter("FinanceChargePercent", financeChargePercentage));
            financeCharges.Find();
            if (financeCharges.First == null)
                return null;

            return financeCharges.First;
        }

        /// <summary>
        /// Copies the friendly names of up to ten attachments into Attachment1 to Attachment10, in
        /// collection order.
        /// </summary>
        protected override void PopulateAttachment(Sage.Accounting.TradeLedger.Trader trader, TraderDTO dto)
        {
            var customer = (Customer)trader;
            int copiedAttach = 1;

            // The loop bound is the attachment count capped at 10 and the counter is 1-based.
            // Example: 12 attachments fill slots 1-10, while 3 fill slots 1-3 and leave slots 4-10
            // unchanged.
            for (int index = customer.Attachments.Count > 10 ? 10 : customer.Attachments.Count; copiedAttach <= index; copiedAttach++)
            {
                // Grab friendly name
                var friendlyName = customer.Attachments[copiedAttach - 1].Fields["FriendlyName"].GetString();

                // The counter never exceeds 10, so the default branch is never reached.
                switch (copiedAttach)
                {
                    case 1:
                        dto.Attachment1 = friendlyName;
                        continue;
                    case 2:
                        dto.Attachment2 = friendlyName;
                        continue;
                    case 3:
                        dto.Attachment3 = friendlyName;
                        continue;
                    case 4:
                        dto.Attachment4 = friendlyName;
                        continue;
                    case 5:
                        dto.Attachment5 = friendlyName;
                        continue;
                    case 6:
                        dto.Attachment6 = friendlyName;
                        continue;
                    case 7:
                        dto.Attachment7 = friendlyName;
                        continue;
                    case 8:
                        dto.Attachment8 = friendlyName;
                        continue;
                    case 9:
                        dto.Attachment9 = friendlyName;
                        continue;
                    case 10:
                        dto.Attachment10 = friendlyName;
                        continue;
                    default:
                        continue;
                }
            }
        }

        /// <summary>
        /// Copies customer-only settings into the DTO, then the price band and discount names
        /// through PopulatePriceing.
        /// </summary>
        protected override void PopulateExtra(Sage.Accounting.TradeLedger.Trader trader, TraderDTO dto)
        {
            var customer = (Customer)trader;
            var customerDTO = (CustomerDTO)dto;
            customerDTO.UsetaxcodeasSOPdefault = customer.UseTaxCodeAsDefault;
            customerDTO.DUNSCode = customer.DUNSCode;
            customerDTO.FinanceCharges = customer.FinanceCharge.FinanceChargePercent;
            // The statement layout enum name is stored without its StatementLayout suffix, the
            // same short form FindStatementLayout accepts.
            customerDTO.StatementProduction = Enum.GetName(typeof(StatementLayoutTypeEnum), customer.CustomerStatementSettings.StatementLayoutType).Replace("StatementLayout", string.Empty);
            customerDTO.UseConsolidatingBilling = customer.CustomerDocumentTerms.UseConsolidatedBilling;
            customerDTO.InvoiceDiscount = customer.InvoiceDiscountPercent;
            customerDTO.LineDiscount = customer.LineDiscountPercent;
            // The head-office status is stored as its enum name, the form FindHeadOfficeLayout
            // parses back.
            customerDTO.HeadOfficeStatus = Enum.GetName(typeof(EnumHeadOfficeStatus), customer.OfficeType);
            // Only satellite accounts get an associated head-office reference; for others the DTO
            // value is left untouched.
            if (customer.OfficeType == EnumHeadOfficeStatus.Satellite)
                customerDTO.AssociatedHeadOffice = customer.CustomerStatementSettings.HeadOfficeTrader.Reference;
            // The layout names come from GetLayoutName, so a layout version not found among the
            // document type's layouts gives an empty string.
            customerDTO.SalesInvoiceLayout = GetLayoutName(DocumentTypeEnum.SalesInvoice, customer.CustomerDocumentTerms.InvoiceDocument);
            customerDTO.SalesCreditNoteLayout = GetLayoutName(DocumentTypeEnum.SalesCreditNote, customer.CustomerDocumentTerms.CreditNoteDocument);
            // Pricing runs last, after every other customer setting has been copied.
            PopulatePriceing(customer, customerDTO);
        }

        /// <summary>
        /// Copies the note text and date (time part dropped) of up to ten memos into Memo1 to
        /// Memo10; a null memo collection leaves them all untouched.
        /// </summary>
        protected override void PopulateMemo(Sage.Accounting.TradeLedger.Trader trader, TraderDTO dto)
        {
            var customer = (Customer)trader;
            if (customer.Memos == null)
            {
                return;
            }
            var copyMemos = 1;

            // The same capped, 1-based loop as PopulateAttachment: 4 memos fill Memo1-Memo4, and
            // more than 10 stop at Memo10.
            for (int index = customer.Memos.Count > 10 ? 10 : customer.Memos.Count; copyMemos <= index; copyMemos++)
            {
                var memo = customer.Memos[copyMemos - 1];
                switch (copyMemos)
                {
                    case 1:
                        dto.Memo1.Text = memo.Note;
                        dto.Memo1.LastUpdated = memo.DateStamp.Date;
                        continue;
                    case 2:
                        dto.Memo2.Text = memo.Note;
                        dto.Memo2.LastUpdated = memo.DateStamp.Date;
                        continue;
                    case 3:
                        dto.Memo3.Text = memo.Note;
                        dto.Memo3.LastUpdated = memo.DateStamp.Date;
                        continue;
                    case 4:
                        dto.Memo4.Text = memo.Note;
                        dto.Memo4.LastUpdated = memo.DateStamp.Date;
                        continue;
                    case 5:
                        dto.Memo5.Text = memo.Note;
                        dto.Memo5.LastUpdated = memo.DateStamp.Date;
                        continue;
                    case 6:
                        dto.Memo6.Text = memo.Note;
                        dto.Memo6.LastUpdated = memo.DateStamp.Date;
                        continue;
                    case 7:
                        dto.Memo7.Text = memo.Note;
                        dto.Memo7.LastUpdated = memo.DateStamp.Date;
                        continue;
                    case 8:
                        dto.Memo8.Text = memo.Note;
                        dto.Memo8.LastUpdated = memo.DateStamp.Date;
                        continue;
                    case 9:
                        dto.Memo9.Text = memo.Note;
                        dto.Memo9.LastUpdated = memo.DateStamp.Date;
                        continue;
                    case 10:
                        dto.Memo10.Text = memo.Note;
                        dto.Memo10.LastUpdated = memo.DateStamp.Date;
                        continue;
                    default:
                        continue;
                }
            }
        }

        /// <summary>
        /// Resolves the stored IDs to names by reading each persistent object.
        /// </summary>
        private void PopulatePriceing(Customer customer, CustomerDTO copyTo)
        {
            var pricebandPersistentModel = new PriceBand();
            // The price band is always read, using the PriceBandID from the document terms.
            pricebandPersistentModel.Read(customer.CustomerDocumentTerms.PriceBandID);
            copyTo.PriceBand = pricebandPersistentModel.Name;
            // The discount group is read only when the account has a group key, but the read uses
            // the group ID from the document terms.
            if (customer.CustomerAccount.CustomerDiscountGroupDbKey != null)
            {
                var groupPersistentModel = new CustomerDiscountGroup();
                groupPersistentModel.Read(customer.CustomerDocumentTerms.CustomerDiscountGroupID);
                copyTo.DiscountGroup = groupPersistentModel.Name;
            }
            // The order value discount is read with the same account key whose null check guards
            // this block.
            if (customer.CustomerAccount.OrderValueDiscountDbKey != null)
            {
                var discountOrderValuePersistentModel = new OrderValueDiscount();
                discountOrderValuePersistentModel.Read(customer.CustomerAccount.OrderValueDiscountDbKey);
                copyTo.OrderValueDiscount = discountOrderValuePersistentModel.Name;
            }
        }

        /// <summary>
        /// Fully qualified name of the Sage entity class this DAO serves.
        /// </summary>
        protected override string GetEntityClassName
        {
            get { return "Sage.Accounting.SalesLedger.Customer"; }
        }

        /// <summary>
        /// Resolves a code to the Sage object through GetCustomerData, i.e. a factory fetch by
        /// reference.
        /// </summary>
        public override object GetSageObjectForCode(string code)
        {
            return GetCustomerData(code);
        }

        /// <summary>
        /// Returns a new customers collection from the factory, with no query or filter applied.
        /// </summary>
        public override Sage.ObjectStore.IMetaDataObjectCollection GetSageCollectionObject()
        {
            return Sage.Accounting.SalesLedger.CustomersFactory.Factory.CreateNew();
        }
    }
}
