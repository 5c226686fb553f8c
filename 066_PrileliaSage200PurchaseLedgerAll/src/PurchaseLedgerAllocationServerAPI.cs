/*
 * Supplies the purchase-ledger specific settings for the shared LedgerAllocationServerAPI base
 * class. Those settings are the module identifier, the licence service, a list of criterion names
 * and the database key string. All data access objects and validator groups are passed straight to
 * the base constructor, so the allocation work itself happens there. This class only answers the
 * questions the base asks through overridden members.
 */
using Autofac.Extras.DynamicProxy;
using Prilelia.API.Common.Licence;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger.Allocation;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.PurchaseLedger.Allocation;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types;
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.PurchaseLedgerAllocation.Server.Validation.Groups;
using Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation;

namespace Prilelia.Sage200.PurchaseLedgerAllocation.Server
{
    /// <summary>
    /// The three generic arguments fix the DTO types the base works with: the bank allocation, the
    /// allocation and the allocation detail.
    /// </summary>
    public class PurchaseLedgerAllocationServerAPI
        : LedgerAllocationServerAPI<PurchaseBankAllocationDTO, PurchaseAllocationDTO, AllocationDetailDTO>,
        IPurchaseLedgerAllocationAPI
    {
        /// <summary>
        /// printingService defaults to null. Autofac uses that default when no IPrintingService is
        /// registered, so the API can still be built without one.
        /// </summary>
        public PurchaseLedgerAllocationServerAPI(IAPIServiceAggregate apiServiceAggregate, 
            ILedgerAllocationSDAO ledgerAllocationSDAO, 
            IBankSDAO bankSDAO, 
            PurchaseAutoAllocationsValidatorGroup autoAllocationValidators, 
            LedgerAllocationValidatorGroup<PurchaseBankAllocationDTO> ledgerAllocationValidatorGroup, 
            IPrintingService printingService =null)
         : base(apiServiceAggregate, ledgerAllocationSDAO, bankSDAO, autoAllocationValidators, ledgerAllocationValidatorGroup, printingService)
        {
            
        }
 
        protected override ModuleTypeEnum CurrentModule
        {
            // Identifies this API as the purchase ledger allocation module wherever the base asks
            // for the current module.
            get { return ModuleTypeEnum.PurchaseLedgerAllocation; }
        }

        /// <summary>
        /// This specifies the Sage Licensing Module used.
        /// </summary>
        protected override LicenceService LicenceServiceFactory()
        {
            // Both licence classes are passed as type arguments, and the base's
            // InternalLicenceServiceFactory chooses between them.
            return InternalLicenceServiceFactory<PurchaseLedgerAllocationExLicence, PurchaseLedgerAllocationLicence>();
        }

        public override List<string> IgnorableCriterias
        {
            get
            {
                // A new list of eighteen criterion names is built on every read. A caller that
                // adds or removes entries does not change what the next read returns. The names
                // must be spelled exactly as the consumer compares them, including the mixed-case
                // Supplier_Analysis entries.
                return (new List<string>
                            {
                                "ANALYSIS_PERIOD",
                                "ACCOUNTING_PERIOD",
                                "ACCOUNT",
                                "SHORT_NAME",
                                "CURRENCY",
                                "EU_COUNTRY",
                                "BALANCE",
                                "LAST_UPDATE",
                                "LAST_TRAN",
                                "STOP_FLAG",
                                "TRAN_DATE",
                                "TRAN_TYPE",
                                "QUERY",
                                "UNALLOC",
                                "PAYMENT_TYPE",
                                "Supplier_Analysis_1",
                                "Supplier_Analysis_2",
                                "Supplier_Analysis_3",
                            });
            }
        }

        /// <summary>
        /// Database specific key string used as an identifier of the unique record to fetch or persist.
        /// example: "Key_SLCustomerAccounts_AccountCode"
        /// </summary>
        public override string KeyCriteria
        {
            // Names the supplier account number key in the purchase ledger supplier accounts
            // table, following the pattern shown in the summary above.
            get { return "Key_PLSupplierAccounts_SupplierAccountNumber"; }
        }
    }
}
