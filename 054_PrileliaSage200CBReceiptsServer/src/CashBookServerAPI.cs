/*
 * Base class for the cash book server APIs, holding data access services taken from the aggregate
 * and serving the lookup lists used while entering cash book lines: cost or revenue types, project
 * codes, banks, currencies, sales tax codes and active transaction analysis codes. Each lookup
 * that reaches the data layer first calls RegisterInstancesAndReset from the base business API.
 * Derived classes supply project items and the bank entry type, which also filters the directly
 * run cash book report. Printing goes through the injected printing service when there is one,
 * otherwise through the accounting library's reporting service.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.ProjectAccounting;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types;
using Sage.Accounting;
using static Sage.Accounting.Application;
using Sage.Accounting.NominalLedger;
using Sage.Accounting.Reporting;

namespace Prilelia.Sage200.CBReceipts.Server
{
    public abstract class CashBookServerAPI : S200BusinessAPI, ICashBookAPI
    {
        #region Fields
        private readonly IProjectCodeSDAO _projectCodeSDAO;
        protected readonly IProjectItemSDAO ProjectItemSDAO;
        private readonly ICurrencySDAO _currencySDAO;
        private readonly IBankSDAO _bankSDAO;
        private readonly ITaxCodesAndTypesSDAO _taxCodesAndTypesSDAO;
        private readonly IPrintingService _printingService;
        #endregion

        #region Constructors

        /// <summary>
        /// Only the aggregate is required; the printing service defaults to null, and PrintCashBook
        /// checks for that before choosing its path.
        /// </summary>
        protected CashBookServerAPI(ICBServiceAggregate cbServiceAggregate, IPrintingService printingService = null): base(cbServiceAggregate)
        {
            _projectCodeSDAO = cbServiceAggregate.ProjectCodeSDAO;
            ProjectItemSDAO = cbServiceAggregate.ProjectItemSDAO;
            _currencySDAO = cbServiceAggregate.CurrencySDAO;
            _bankSDAO = cbServiceAggregate.BankSDAO;
            _taxCodesAndTypesSDAO = cbServiceAggregate.TaxAndTypeCodesSDAO;
            _printingService = printingService;
        }
        #endregion

        #region Lookup functions
        /// <summary>
        /// Builds a fixed two-item list in memory, so unlike the other lookups it does not call
        /// RegisterInstancesAndReset.
        /// </summary>
        public List<CodeAndNameDTO> GetCostRevenueTypes()
        {
            return new List<CodeAndNameDTO>
            {
                new CodeAndNameDTO("COST", "COST"),
                new CodeAndNameDTO("REVENUE", "REVENUE")
            };
        }

        public virtual List<ProjectCodeForBrowse> GetProjectCodes()
        {
            RegisterInstancesAndReset();

            return _projectCodeSDAO.GetProjectCodes();
        }

        public abstract List<ProjectItemForBrowse> GetProjectItems(string projectCode, bool asCostOrRevenue);

        public List<BankDTO> GetBanks()
        {
            RegisterInstancesAndReset();

            return _bankSDAO.GetBanks();
        }

        public List<CodeAndNameDTO> GetCurrencies()
        {
            RegisterInstancesAndReset();

            return _currencySDAO.GetCurrencies();
        }

        public List<TaxCodeDTO> GetTaxCodes()
        {
            RegisterInstancesAndReset();

            // Only sales tax codes are returned, for whichever derived API serves the call.
            return _taxCodesAndTypesSDAO.GetTaxCodes(TaxCodeFilter.Sales);
        }

        public List<CodeAndNameDTO> GetTransactionAnalysisCodes()
        {
            RegisterInstancesAndReset();

            // Queries the accounting library's analysis code collection, keeping only rows whose
            // Active field equals true, runs the query, then maps each code to a code and
            // description pair.
            var codes = NominalTransactionAnalysisCodesFactory.Factory.CreateNew();
            codes.Query.Filters.Add(new Sage.ObjectStore.Filter("Active", Sage.Common.Data.FilterOperator.Equal, true));
            codes.Query.Find();

            return codes.Cast<NominalTransactionAnalysisCode>().Select(c => new CodeAndNameDTO(c.Code, c.Description)).ToList();

        }
        #endregion

        /// <summary>
        /// Returns null unless a derived class overrides it.
        /// </summary>
        public virtual IMainBusinessObject CalculatePrices(MainBusinessDTO batchDTO)
        {
            return null;
        }

        /// <summary>
        /// Supplied by each derived API and used as the TRAN_TYPE criterion value when the report
        /// is run directly.
        /// </summary>
        public abstract BankEntryTypeEnum ModuleType { get; }
        public bool PrintCashBook(List<string> banks, string useLayout)
        {
            // With a printing service, the bank codes and layout go to it unchanged and its result
            // is returned; the report criteria below are built only without one.
            if (_printingService != null)
            {
                var criteria = new CommonPrintObject
                {
                    DocumentNos = banks,
                    Layout = useLayout
                };

                return _printingService.PrintReport(CurrentModule, criteria, "");
            }
            // Fallback path: runs the layout file as a report shown on screen, with five named
            // criteria of which only ACCOUNT_CODE and TRAN_TYPE get values.
            var report = Application.ReportingService.CreateReport();
            var criterias = new Criteria();
            var criterion = criterias.Add();
            criterion.Name = "ACCOUNT_CODE";
            var values = new List<object>();
            // Each bank code must parse as an integer, so ["1200", "1210"] gives values 1200 and
            // 1210; Convert.ToInt32 throws FormatException on text such as "A1" and turns null
            // into 0.
            foreach (var bank in banks)
            {
                values.Add(Convert.ToInt32(bank));
            }

            // ToArray copies the list, so clearing it below for TRAN_TYPE leaves the account
            // criterion's values intact.
            criterion.Values = values.ToArray();

            // ACCOUNT_DESC, TRAN_DATE and STATEMENT_PAGE_NUMBER are added by name only, with no
            // values set here.
            criterion = criterias.Add();
            criterion.Name = "ACCOUNT_DESC";

            criterion = criterias.Add();
            criterion.Name = "TRAN_DATE";

            criterion = criterias.Add();
            criterion.Name = "TRAN_TYPE";
            values.Clear();
            // The enum value is stored boxed as an object, not converted to its number.
            values.Add(ModuleType);

            criterion.Values = values.ToArray();

            criterion = criterias.Add();
            criterion.Name = "STATEMENT_PAGE_NUMBER";

            report.FileName = useLayout;
            report.OutputMode = OutputModeEnum.View;
            report.Criteria = criterias;

            // Returns true once Run returns; an exception from the report is not caught here and
            // reaches the caller.
            report.Run();
            return true;
        }
    }
}
