/*
 * Sales-ledger browse service that passes customer, delivery-address, credit/debit allocation,
 * tax-settlement and analysis-code queries to the DAOs injected through its constructor. Each of
 * these query methods calls CheckLicence before delegating and returns the DAO result unchanged.
 * Customer column metadata is built from the Sage customer view on first request and then cached
 * on the instance. Tax-settlement and delivery-address metadata are returned straight from
 * readonly fields.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Types.Browse;
using ISLBrowseServices = Prilelia.Sage200.Finance.Types.Browse.ISLBrowseServices;
using Prilelia.DTO.Base.MetaData;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Finance.Server.CustomerDeliveryAddress;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Sage200.Finance.Server.CoreBrowse
{
    using BrowseMetadata = Prilelia.DTO.Base.MetaData.BrowseMetadata;

    public class SLBrowseServices : BrowseServicesBase, ISLBrowseServices
    {
        private readonly ICustomerDAO _customerDAO;
        private readonly ISalesLedgerAllocationSDAO _salesLedgerAllocationSDAO;
        private readonly ICustomerDeliveryAddressDAO _customerDeliveryAddressDAO;
        private readonly IAnalysisCodesSDAO _salesAnalysisCodesSDAO;

        /// <summary>
        /// Every dependency is checked here, so a constructed instance always holds four non-null
        /// DAOs and the methods below never test for null.
        /// </summary>
        public SLBrowseServices(ICustomerDAO customerDAO, ISalesLedgerAllocationSDAO salesLedgerAllocationSDAO, 
            ICustomerDeliveryAddressDAO customerDeliveryAddressDAO,  IAnalysisCodesSDAO salesAnalysisCodesSDAO)
        {
            _customerDAO = customerDAO ?? throw new ArgumentNullException(nameof(customerDAO));
            _salesLedgerAllocationSDAO = salesLedgerAllocationSDAO ?? throw new ArgumentNullException(nameof(salesLedgerAllocationSDAO));
            _customerDeliveryAddressDAO = customerDeliveryAddressDAO ?? throw new ArgumentNullException(nameof(customerDeliveryAddressDAO));
            _salesAnalysisCodesSDAO = salesAnalysisCodesSDAO ?? throw new ArgumentNullException(nameof(salesAnalysisCodesSDAO));
        }

        public List<object> CustomersByFieldsAsObjects(BrowseGetDataArgs dataArgs)
        {
            CheckLicence();
            return _customerDAO.CustomerByFieldsAsObjects(dataArgs);
        }

        public List<CustomerBrowseDTO> GetBrowseDTOs(MasterDataServiceArgs masterDataServiceArgs)
        {
            CheckLicence();
            // The base-typed argument is cast to ActiveBrowseGetDataArgs so its GetInactive flag
            // can be passed on. Any other MasterDataServiceArgs subtype makes this cast throw
            // InvalidCastException.
            return _customerDAO.GetCustomers(((ActiveBrowseGetDataArgs)masterDataServiceArgs).GetInactive);
        }

        public List<CustomerDTO> GetDTOs(MasterDataServiceArgs masterDataServiceArgs)
        {
            CheckLicence();
            return _customerDAO.GetDTOs(masterDataServiceArgs);
        }

        /// <summary>
        /// Reads the credit and debit entries through the allocation DAO, which also serves
        /// TaxSettlementByFieldsAsObjects.
        /// </summary>
        public LedgerAllocationCreditDebitDTO GetCustomersCreditDebitEntries(BrowseGetDataArgs dataArgs)
        {
            CheckLicence();
            return _salesLedgerAllocationSDAO.GetTraderCreditDebitEntries(dataArgs);
        }

        public List<object> CustomerDeliveryAddressByFieldsAsObjects(BrowseGetDataArgs dataArgs)
        {
            CheckLicence();
            return _customerDeliveryAddressDAO.CustomerDeliveryAddressByFieldsAsObjects(dataArgs);
        }

        public List<object> TaxSettlementByFieldsAsObjects(BrowseGetDataArgs dataArgs)
        {
            CheckLicence();
            return _salesLedgerAllocationSDAO.TaxSettlementByFieldsAsObjects(dataArgs);
        }
        public List<CodeAndNameDTO> GetAnalysisCodes(short index)
        {
            CheckLicence();
            return _salesAnalysisCodesSDAO.GetAnalysisCodes(index);
        }

        /// <summary>
        /// Stays null until GetCustomerMetadata first runs, and then holds the built list for the
        /// life of this instance.
        /// </summary>
        private List<BrowseMetadata> _custMetadata;
        public List<BrowseMetadata> GetCustomerMetadata()
        {
            if (_custMetadata == null)
            {
                // The metadata is derived from the Sage CustomerView, together with the Reference,
                // ShortName and Name schema fields. ToList materialises it once, so later calls do
                // not enumerate the provider again.
                _custMetadata = new MetadataProvider().GetMetadata(new Sage.MMS.View.Data.SalesLedger.CustomerView(), new[] { CustomerSchema.Reference, CustomerSchema.ShortName, CustomerSchema.Name })
                    .ToList();
            }
            // The same list instance goes to every caller, so a caller that adds or removes
            // entries changes what later calls receive.
            return _custMetadata;
        }

        private readonly List<BrowseMetadata> _taxSettlementMetadata;
        public List<BrowseMetadata> GetTaxSettlementMetadata()
        {
            return _taxSettlementMetadata;
        }

        private readonly List<BrowseMetadata> _customerDeliveryAddressMetadata;
        public List<BrowseMetadata> GetCustomerDeliveryAddressMetadata()
        {
            return _customerDeliveryAddressMetadata;
        }
    }
}
