/*
 * Sales-ledger variant of the generic ledger allocation server API, binding the bank, allocation
 * and detail DTO types for sales receipts. The constructor passes its collaborators to the base
 * class. The overrides supply the module type, the licence services, the criteria names kept out
 * of default handling and the key criterion for customer account lookups.
 */
using Prilelia.API.Common.Licence;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation;
using Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation;
using Prilelia.Sage200.Finance.Types.SalesLedger.Allocation;
using Prilelia.Sage200.SalesLedgerAllocation.Server.Validation;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Types.Interfaces;
using System.Collections.Generic;

namespace Prilelia.Sage200.SalesLedgerAllocation.Server
{
    /// <summary>
    /// Server API for SalesLedgerAllocation
    /// </summary>
    public class SalesLedgerAllocationServerAPI : LedgerAllocationServerAPI<SalesBankAllocationDTO, SalesAllocationDTO, SalesAllocationDetailDTO>
        , ISalesLedgerAllocationAPI
    {
        /// <summary>
        /// The two validator groups arrive in the opposite order to the base constructor's
        /// parameters: the auto-allocation group is passed before the manual allocation group. The
        /// printing service is optional and defaults to null.
        /// </summary>
        public SalesLedgerAllocationServerAPI(IAPIServiceAggregate apiServiceAggregate,
                                            ILedgerAllocationSDAO ledgerAllocationSDAO,
                                            IBankSDAO bankSDAO,
                                            LedgerAllocationValidatorGroup<SalesBankAllocationDTO> salesLedgerAllocationsValidatorGroup,
                                            SalesLedgerAutoAllocationsValidatorGroup salesLedgerAutoAllocationsValidatorGroup,                                            
                                            IPrintingService printingService = null)
            : base(apiServiceAggregate, ledgerAllocationSDAO, bankSDAO, salesLedgerAutoAllocationsValidatorGroup, salesLedgerAllocationsValidatorGroup, printingService)
        {
        }

        protected override ModuleTypeEnum CurrentModule
        {
            get { return ModuleTypeEnum.SalesLedgerAllocation; }
        }

        protected override LicenceService LicenceServiceFactory()
        {
            // Picks between the extended and standard licence classes through the generic
            // arguments of the base helper.
            return InternalLicenceServiceFactory<SalesLedgerAllocationExLicence, SalesLedgerAllocationLicence>();
        }

        /// <summary>
        /// Criterias we may not want to manage the default way
        /// </summary>
        public override List<string> IgnorableCriterias
        {
            get
            {
                // A new list is built on each read, so a caller can change the returned list
                // without affecting later reads.
                return new List<string>() { "ANALYSIS_PERIOD", "ACCOUNTING_PERIOD", "ACCOUNT", "SHORT_NAME", "CURRENCY", "EU_COUNTRY", "BALANCE", "LAST_UPDATE", 
                    "LAST_TRAN", "STOP_FLAG","FINANCE", "TRAN_DATE", "TRAN_TYPE", "QUERY", "UNALLOC"};
            }
        }

        public override string KeyCriteria
        {
            get
            {
                // Names the customer account number key criterion.
                return "Key_SLCustomerAccounts_CustomerAccountNumber";
            }
        }
    }
}
