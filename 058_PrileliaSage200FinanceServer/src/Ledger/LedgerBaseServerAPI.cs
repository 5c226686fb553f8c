/*
 * Provides shared ledger lookups and report printing for concrete ledger APIs. Each of the four
 * lookups calls RegisterInstancesAndReset first, then delegates to the nominal account or
 * transaction analysis data object, and its result is cached per company through the attribute.
 * PrintItems sends document references to the injected printing service, or to a ReportHelper
 * filtered by KeyCriteria when no service was supplied.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using Autofac;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Enums;
using Prilelia.Sage200.Finance.Server.Helper;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types;
using Sage.Accounting.Reporting;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Finance.Server.Ledger
{
    [DataContract]
    public abstract class LedgerBaseServerAPI : S200BusinessAPI, ILedgerAPI
    {
        private readonly INominalAccountSDAO _nominalAccountSDAO;
        private readonly INominalTransactionAnalysisSDAO _nominalTransactionAnalysisSDAO;

        /// <summary>
        /// Optional, unlike the two data objects, which are null-checked; PrintItems falls back to
        /// ReportHelper when this is null.
        /// </summary>
        private readonly IPrintingService _printingService;

        protected LedgerBaseServerAPI(IAPIServiceAggregate apiServiceAggregate,
            INominalAccountSDAO nominalAccountSDAO,
            INominalTransactionAnalysisSDAO nominalTransactionAnalysisSDAO,
            IPrintingService printingService) : base(apiServiceAggregate)
        {
            _nominalAccountSDAO = nominalAccountSDAO ?? throw new ArgumentNullException(nameof(nominalAccountSDAO));
            _nominalTransactionAnalysisSDAO = nominalTransactionAnalysisSDAO ??
                                              throw new ArgumentNullException(nameof(nominalTransactionAnalysisSDAO));
            _printingService = printingService;
        }

        [CacheResultByCompany]
        public List<CodeAndNameDTO> GetNominalTransactionAnalysis()
        {
            RegisterInstancesAndReset();
            return _nominalTransactionAnalysisSDAO.GetNominalTransactionAnalysis();
        }

        [CacheResultByCompany]
        public List<CodeAndNameDTO> GetDocumentTypes()
        {
            RegisterInstancesAndReset();
            // Every code is an empty string, and each name of InvoiceDocumentTypeEnum becomes the
            // Name.
            return Enum.GetNames(typeof(InvoiceDocumentTypeEnum)).Select(d => new CodeAndNameDTO(string.Empty, d))
                .ToList();
        }

        [CacheResultByCompany]
        public NominalAccountBrowseDTO GetDefaultNominalCodeDetails(string accountNumber, string department,
            string costCentre)
        {
            RegisterInstancesAndReset();
            // The data object takes cost centre before department, the reverse of this method's
            // parameter order.
            return _nominalAccountSDAO.FetchBrowseDTO(accountNumber, costCentre, department);
        }


        [CacheResultByCompany]
        public List<CodeAndNameDTO> GetCostCentres()
        {
            RegisterInstancesAndReset();
            return _nominalAccountSDAO.GetCostCentres();
        }

        /// <summary>
        /// Name of the report criterion that PrintItems fills with the references; with no
        /// initializer the base getter returns null, so a subclass must override it.
        /// </summary>
        public virtual string KeyCriteria { get; }

        /// <summary>
        /// Handed to AddBlankCriterion after the key criterion is set; only this class's private
        /// setter can assign it.
        /// </summary>
        public virtual List<string> Criterias { get; private set; }

        public bool PrintItems(List<string> items, string useLayout)
        {
            // A null or empty list counts as success and prints nothing; the layout is checked
            // only after this.
            if (items == null || items.Count == 0) return true;
            if (string.IsNullOrWhiteSpace(useLayout)) throw new ArgumentNullException(nameof(useLayout));
            // Replace strips every '#' in the name, not just the leading one, so '#Inv#1' becomes
            // 'Inv1'.
            if (useLayout.StartsWith("#"))
            {
                useLayout = useLayout.Replace("#", string.Empty);
            }

            if (_printingService != null)
            {
                var printObject = new CommonPrintObject()
                {
                    DocumentNos = items,
                    Layout = useLayout
                };
                // This path returns here, so KeyCriteria and Criterias play no part in it; an
                // empty string is passed as the third argument.
                return _printingService.PrintReport(CurrentModule, printObject, "");
            }

            var reportHelper = new ReportHelper();
            var sageItems = new List<object>();
            foreach (var reference in items)
            {
                sageItems.Add(reference);
            }

            // The callback adds one criterion named KeyCriteria whose values are the references
            // from the outer items list, not from the seItems argument, and then lets
            // AddBlankCriterion handle Criterias.
            return reportHelper.PrintItems(sageItems, useLayout, (criteria, seItems) =>
            {
                Criterion criterion;
                var values = new List<object>();
                criterion = criteria.Add();
                criterion.Name = KeyCriteria;
                foreach (var reference in items)
                {
                    values.Add(reference);
                }

                criterion.Values = values.ToArray();

                reportHelper.AddBlankCriterion(criteria, Criterias);
            });
        }
    }
}
