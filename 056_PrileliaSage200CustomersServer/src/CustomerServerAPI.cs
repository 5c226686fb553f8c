/*
 * Serves customer accounts through the shared trader API base, using customer data access, price
 * book and document layout lookups, and the customer validator group. Most members either give the
 * base class customer-specific values (module, licence, print criteria name, record lookups) or
 * pass straight through to one data-access object. Listing traders requires browse rights from the
 * module access check. Printing builds report criteria keyed on the primary keys of the selected
 * customers.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Types.SalesLedger;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting;
using Sage.Accounting.TradeLedger;
using Sage.ObjectStore;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Types.Browse;
using Prilelia.Sage200.Types.Interfaces;
using Prilelia.API.Types.MetaData;
using Prilelia.Sage200.Customers.Server.Validation;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Core;
using Prilelia.Sage200.Finance.Server.PriceBook;
using Prilelia.Sage200.Finance.Server.Trader;

using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.DTO.Base;
using Prilelia.API.Common.Licence;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;

namespace Prilelia.Sage200.Customers.Server
{
    public class CustomerServerAPI
    : TraderServerAPI<CustomerBaseDTO, CustomerDTO, CustomerValidatorGroup>, ICustomerAPI
    {
        private readonly ICustomerDAO _customerDAO;
        private readonly IDocumentLayoutsSDAO _documentLayoutsSDAO;
        private readonly IPriceBookSDAO _priceBookSDAO;
        private readonly API.Common.Validation.DTOValidatorGroup _customerValidatorGroup;

        public CustomerServerAPI(IAPIServiceAggregate apiServiceAggregate, IPriceBookSDAO priceBookSDAO,
        IDocumentLayoutsSDAO documentLayoutsSDAO, ICurrencySDAO currencySDAO,
        INextValueProvider traderNextValueProvider, ICustomerDAO customerDAO,
        IAnalysisCodesSDAO salesAnalysisCodesSDAO, CustomerValidatorGroup customerValidatorGroup, IPrintingService printingService)
        : base(apiServiceAggregate, currencySDAO, traderNextValueProvider, customerDAO, customerValidatorGroup, salesAnalysisCodesSDAO, printingService)
        {
            // A null dependency fails construction with an ArgumentNullException naming the
            // parameter, rather than failing on first use.
            _customerDAO = customerDAO ?? throw new ArgumentNullException(nameof(customerDAO));
            _priceBookSDAO = priceBookSDAO ?? throw new ArgumentNullException(nameof(priceBookSDAO));
            _documentLayoutsSDAO = documentLayoutsSDAO ?? throw new ArgumentNullException(nameof(documentLayoutsSDAO));
            _customerValidatorGroup = customerValidatorGroup ?? throw new ArgumentNullException(nameof(customerValidatorGroup));
        }

        protected override ModuleTypeEnum CurrentModule => ModuleTypeEnum.Customers;


        protected override LicenceService LicenceServiceFactory()
        {
            // Builds the licence service through the base class helper, parameterised with the two
            // customer licence types.
            return InternalLicenceServiceFactory<CustomersExLicence, CustomersLicence>();
        }

        public override IEnumerable<TraderDTO> Downloads(MasterDataServiceArgs masterDataServiceArgs)
        {
            return _customerDAO.GetDTOs(masterDataServiceArgs);
        }

        public override bool GenerateAccountReference(Trader trader)
        {
            // Casts to a sales ledger customer, so any other trader type throws
            // InvalidCastException. It then reads the generate-reference setting from that
            // customer's sales ledger.
            return ((Sage.Accounting.SalesLedger.Customer)trader).SalesLedger.GenerateAccountReference;
        }

        public override List<CodeAndNameDTO> GetAnalysisCodes(short index)
        {
            return AnalysisCodesSDAO.GetAnalysisCodes(index);
        }

        protected override string GetLicenceName()
        {
            return "Customers";
        }
        
        public API.Common.Validation.DTOValidatorGroup CustomerValidatorGroup => _customerValidatorGroup;

        public override List<CodeAndNameDTO> GetRoles()
        {
            return TraderDAO.GetRoles(true);
        }

        protected override Trader GetTrader(string trader)
        {
            // The cast throws if the data-access object returns something that is not a Trader.
            return (Trader)_customerDAO.GetSageObjectForCode(trader);
        }

        public override bool GetGenerateAccountsSetting()
        {
            // Reads the setting from the fetched sales ledger, not from a trader, so no customer
            // has to be loaded first.
            Sage.Accounting.SalesLedger.SalesLedger salesLedger = Sage.Accounting.SalesLedger.SalesLedgerFactory.Factory.Fetch();

            return salesLedger.GenerateAccountReference;
        }

        /// <summary>
        ///   Gets the customers filtered on the active status
        /// </summary>
        public override List<TraderForBrowseDTO> GetTraders(bool activeStatus)
        {
            // A caller without browse rights gets an access exception rather than an empty list.
            if (!ModuleAccessCheck.CanBrowse())
            {
                throw new Sage200AccessException("You cannot browse accounts. ");
            }

            // The cast throws if the data-access object yields any item that is not a
            // TraderForBrowseDTO.
            return _customerDAO.GetCustomers(activeStatus).Cast<TraderForBrowseDTO>().ToList();

        }

        public List<CodeAndNameDTO> GetHeadOffice()
        {
            // Builds one entry for each head office status value. ToString and Enum.GetName give
            // the same text for a defined value, so code and name match.
            return Enum.GetValues(typeof(EnumHeadOfficeStatus)).Cast<EnumHeadOfficeStatus>().Select(
                value => new CodeAndNameDTO(value.ToString(), Enum.GetName(typeof(EnumHeadOfficeStatus), value)))
                .ToList();
        }

        public List<CodeAndNameDTO> GetCreditNotesLayouts()
        {
            // Uses the sales ledger credit note document type; GetSalesInvoiceLayouts uses the
            // invoice type from the same source.
            return _documentLayoutsSDAO.GetDocumentLayouts(DocumentTypeEnum.dtSLCreditNote);
        }

        public List<CodeAndNameDTO> GetDiscountGroup()
        {
            return _priceBookSDAO.GetCustomerDiscountGroups();
        }

        public List<CodeAndNameDTO> GetFinanceCharges()
        {
            return _documentLayoutsSDAO.GetFinanceCharges();
        }

        public List<PriceBandAndOrderDiscountDTO> GetOrderValueDiscounts()
        {
            return _priceBookSDAO.GetOrderValueDiscounts();
        }

        public List<PriceBandAndOrderDiscountDTO> GetPriceBands()
        {
            return _priceBookSDAO.GetPriceBands();
        }

        public List<CodeAndNameDTO> GetSalesInvoiceLayouts()
        {
            return _documentLayoutsSDAO.GetDocumentLayouts(DocumentTypeEnum.dtSLInvoice);
        }

        public List<CodeAndNameDTO> GetStatementLayout()
        {
            return _documentLayoutsSDAO.GetStatementLayouts();
        }

        public List<CustomerBrowseDTO> GetHeadOfficeAccounts()
        {
            return _customerDAO.GetHeadOfficeAccounts();
        }

        protected override PersistentObject GetData(string code)
        {
            // Supplies the persistent record for a code; AddCriteria later casts items like these
            // to PersistentCustomer.
            return _customerDAO.FindPersistentCustomer(code);
        }

        /// <summary>
        /// Must match the name of the first criterion added in AddCriteria, which holds the
        /// selected customers' keys.
        /// </summary>
        protected override string PrintCriteriaName => "Key_SLCustomerAccounts_SLCustomerAccountID";

        protected override void AddCriteria(Sage.Accounting.Reporting.Criteria criteria, List<PersistentObject> items)
        {
            // The first criterion holds the primary key of each selected customer, so the report
            // covers only those customers. An empty items list gives an empty value array.
            var criterion = criteria.Add();
            criterion.Name = "Key_SLCustomerAccounts_SLCustomerAccountID";
            var values = new List<object>();
            foreach(var item in items){
                // Any item that is not a PersistentCustomer makes this cast throw.
                var customer = (PersistentCustomer)(item);
                values.Add(customer.PrimaryKey.Value);
            }
            criterion.Values = values.ToArray();

            // Each remaining criterion is added by name only, with no values set.
            criterion = criteria.Add();
            criterion.Name = "ACCOUNT";

            criterion = criteria.Add();
            criterion.Name = "STOP_FLAG";

            criterion = criteria.Add();
            criterion.Name = "CREDIT_POSITION";

            criterion = criteria.Add();
            criterion.Name = "LAST_UPDATE";

            criterion = criteria.Add();
            criterion.Name = "RETROSPECTIVE";

            criterion = criteria.Add();
            criterion.Name = "SYSAccountStatusName";

            criterion = criteria.Add();
            criterion.Name = "ANALYSIS_PERIOD";

            criterion = criteria.Add();
            criterion.Name = "SHORT_NAME";

            criterion = criteria.Add();
            criterion.Name = "CURRENCY";

            criterion = criteria.Add();
            criterion.Name = "EU_COUNTRY";

            criterion = criteria.Add();
            criterion.Name = "BALANCE";

            criterion = criteria.Add();
            criterion.Name = "LAST_CREDIT_REVIEW";

            criterion = criteria.Add();
            criterion.Name = "LAST_TRAN";

            criterion = criteria.Add();
            criterion.Name = "FINANCE";

            criterion = criteria.Add();
            criterion.Name = "AGEING_DATE";

            criterion = criteria.Add();
            criterion.Name = "AGEING_METHOD";

            criterion = criteria.Add();
            criterion.Name = "Customer_Analysis_1";

            criterion = criteria.Add();
            criterion.Name = "Customer_Analysis_2";

            criterion = criteria.Add();
            criterion.Name = "Customer_Analysis_3";
        }
    }

}
