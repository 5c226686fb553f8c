/*
 * Sales ledger version of the generic ledger invoice API. The constructor passes most dependencies
 * to LedgerInvoiceServerAPI and keeps only the customer DAO. The overrides supply the module type,
 * the licence classes, the project item lookup, the trader list and the customer account search
 * criteria. Both browse methods call the inherited RegisterInstancesAndReset before they read
 * data. GetTraders is built on GetCustomers, so both return the same customers.
 */
using System.Runtime.Serialization;
using Prilelia.API.Common;
using Prilelia.API.Types;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.LedgerInvoice;
using Prilelia.Sage200.Finance.Server.ProjectAccounting;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice;
using Prilelia.Sage200.Finance.Server.Types.SalesInvoice;
using Prilelia.Sage200.Finance.Types;
using Sage.Accounting.ProjectCosting;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.Validation;
using Prilelia.Sage200.Server.Core;
using Sage.Accounting.SalesLedger;
using System.Collections.Generic;
using System.Linq;
using Prilelia.API.Common.Licence;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server;
using Sage.Accounting.Financials;
using Sage.Accounting.TradeLedger;
namespace Prilelia.Sage200.SLInvoices.Server
{
    [DataContract]
    public class SalesInvoiceServerAPI: LedgerInvoiceServerAPI<SalesInvoiceBaseDTO, SalesInvoiceDTO>, ISalesInvoiceAPI
    {
        private readonly ICustomerDAO _customersDao;

        public SalesInvoiceServerAPI(
            IAPIServiceAggregate apiAPIServiceAggregate,
            IProjectItemSDAO projectItemSDAO,
            TradingInstrumentGroupValidator<SalesInvoiceDTO> tradingInstrumentGroupValidator,
            ILedgerInvoiceSDAO ledgerInvoiceSDAO,
            INominalAccountSDAO nominalAccountSDAO,
            INominalTransactionAnalysisSDAO nominalTransactionAnalysisSDAO,
            ICustomerDAO customersDao,
            Sage200.Types.IPrintingService printingService)
            : base(apiAPIServiceAggregate, projectItemSDAO, tradingInstrumentGroupValidator, ledgerInvoiceSDAO, 
                  nominalAccountSDAO, nominalTransactionAnalysisSDAO, printingService)
        {
            // This is the one dependency the class stores itself; the other dependencies go
            // straight to the base constructor.
            Ensure.IsNotNull(nameof(customersDao), customersDao);
            _customersDao = customersDao;
        }

        /// <summary>
        /// The API reports SLInvoice, while SalesInvoiceValidator passes ModuleTypeEnum.Sales to
        /// its own base.
        /// </summary>
        protected override ModuleTypeEnum CurrentModule => ModuleTypeEnum.SLInvoice;

        protected override LicenceService LicenceServiceFactory()
        {
            // Picks between the extended and standard licence classes through the inherited
            // helper; both classes return the same product codes.
            return InternalLicenceServiceFactory<SalesInvoiceExLicence, SalesInvoiceLicence>();
        }


        public override List<ProjectItemForBrowse> GetProjectItems(string projectCode)
        {
            RegisterInstancesAndReset();
            // Asks the project item SDAO for the given project's items under the SalesOrderInvoice
            // integration option.
            return ProjectItemSDAO.GetProjectItems(projectCode, PCIntegrationOptionTypeEnum.SalesOrderInvoice, false);
        }
        public override List<TraderForBrowseDTO> GetTraders()
        {
            // Cast performs a reference conversion on each CustomerBrowseDTO. An element that
            // cannot be assigned to TraderForBrowseDTO would throw while ToList enumerates.
            return GetCustomers().Cast<TraderForBrowseDTO>().ToList();
        }

        public List<Sage200.Finance.Server.Types.SalesLedger.CustomerBrowseDTO> GetCustomers()
        {
            RegisterInstancesAndReset();
            return _customersDao.GetCustomers(false);
        }



        public override string KeyCriteria => "Key_SLCustomerAccounts_CustomerAccountNumber";

        /// <summary>
        /// Each read builds a fresh list, so a caller that changes the returned list does not
        /// affect what later callers see.
        /// </summary>
        public override List<string> Criterias => new List<string>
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
                                                        "FINANCE",
                                                        "TRAN_TYPE",
                                                        "QUERY",
                                                        "UNALLOC"
                                                    };
    }
}
