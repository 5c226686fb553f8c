/*
 * Exposes purchase-invoice operations as a ledger-invoice server API for suppliers. The
 * constructor passes most dependencies to the generic base and keeps only the supplier data access
 * object. Each supplier or project lookup calls the base RegisterInstancesAndReset before it
 * queries. The supplier list also serves as the trader list, and fixed key and criteria names
 * describe the supplier account filters.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using Prilelia.API.Common.Licence;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.LedgerInvoice;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.ProjectAccounting;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Validation;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Types;
using DocumentTypeEnum = Sage.Accounting.Document.DocumentTypeEnum;
using PCIntegrationOptionTypeEnum = Sage.Accounting.ProjectCosting.PCIntegrationOptionTypeEnum;

namespace Prilelia.Sage200.PLInvoice.Server
{
    [DataContract]
    public class PLInvoiceServerAPI :
        LedgerInvoiceServerAPI<PLInvoiceBaseDTO, PLInvoiceDTO>, IPLInvoiceAPI
    {
        private readonly ISupplierDAO _supplierDAO;

        /// <summary>
        /// The base helper chooses between the two licence classes; the rule that decides which one
        /// applies lives in that helper.
        /// </summary>
        protected override LicenceService LicenceServiceFactory()
        {
            return InternalLicenceServiceFactory<PLinvoiceExLicence, PLInvoiceLicence>();
        }

        public PLInvoiceServerAPI(
            IAPIServiceAggregate apiServiceAggregate,
            IProjectItemSDAO projectItemSDAO,
            TradingInstrumentGroupValidator<PLInvoiceDTO> tradingInstrumentGroupValidator,
            ILedgerInvoiceSDAO ledgerInvoiceSDAO,
            INominalAccountSDAO nominalAccountSDAO,
            INominalTransactionAnalysisSDAO nominalTransactionAnalysisSDAO,
            ISupplierDAO supplierDAO,
            IPrintingService printingService)
            : base(
                  apiServiceAggregate,
                  projectItemSDAO,
                  tradingInstrumentGroupValidator,
                  ledgerInvoiceSDAO,
                  nominalAccountSDAO,
                  nominalTransactionAnalysisSDAO,
                  printingService)
        {
            // A null supplier DAO fails here at construction rather than at the first supplier
            // lookup.
            _supplierDAO = supplierDAO ?? throw new ArgumentNullException(nameof(supplierDAO));
        }

        protected override ModuleTypeEnum CurrentModule
        {
            get
            {
                return ModuleTypeEnum.PLInvoice;
            }
        }

        public List<SupplierBrowseDTO> GetSuppliers()
        {
            RegisterInstancesAndReset();
            // The flag is fixed at false, so every caller, including GetTraders, gets the same
            // supplier query.
            return _supplierDAO.GetSuppliers(false);
        }

        public override List<ProjectItemForBrowse> GetProjectItems(string projectCode)
        {
            RegisterInstancesAndReset();
            // Filters project items to the purchase-ledger creditors integration option, with the
            // trailing true flag passed unchanged.
            return ProjectItemSDAO.GetProjectItems(
                    projectCode,
                    PCIntegrationOptionTypeEnum.PCIntegrationPLCreditors,
                    true);
        }

        public override List<TraderForBrowseDTO> GetTraders()
        {
            // The reset happens inside GetSuppliers, so it is not repeated here. Each supplier
            // must convert to TraderForBrowseDTO, or ToList throws InvalidCastException while it
            // enumerates.
            return GetSuppliers().Cast<TraderForBrowseDTO>().ToList();
        }

        public override string KeyCriteria
        {
            get { return "Key_PLSupplierAccounts_SupplierAccountNumber"; }
        }

        public override List<string> Criterias
        {
            get
            {
                // A new list is built on every read, so a caller can change the result without
                // affecting later reads.
                return new List<string>(
                    new[]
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
    }
}
