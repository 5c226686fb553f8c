/*
 * Supplies the lookup lists that browse dropdowns in the finance server use, such as countries,
 * currencies, payment terms, tax codes, project items and additional charges. Most methods call
 * CheckLicence from BrowseServicesBase first and then build their list. Some lists come from the
 * data-access objects bundled in the injected IBrowseServicesParam, some from Sage factories or
 * collections, some from enum members, and a few are fixed in code. The only shared state is the
 * one readonly parameter bundle set in the constructor, so the methods can be called in any order.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.Core;
using Prilelia.Sage200.Finance.Server.ProjectAccounting;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Sage.Accounting;
using Sage.Accounting.Common;
using Sage.Accounting.POP;
using Sage.Accounting.PriceBook;
using Sage.Accounting.ProjectCosting;
using Sage.Accounting.SOP;
using Sage.Accounting.SystemManager;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Finance.Server.CoreBrowse
{
    /// <summary>
    /// The list methods are independent of each other; every data-access call goes through
    /// _browseServicesParam.
    /// </summary>
    public class BrowseServicesServer : BrowseServicesBase, IBrowseServicesServer, IBrowseServerServices
    {
        /// <summary>
        /// Set once in the constructor and never null afterwards, so the methods dereference it
        /// without checks.
        /// </summary>
        private readonly IBrowseServicesParam _browseServicesParam;

        /// <summary>
        /// <para>
        /// Pass the reference of data access objects as dependencies,
        /// specify the dependencies in OpenAccessAPI.Core Library to the IOC Container,
        /// and then the IOC Container would inject the instance which had been registered previously.
        /// </para>
        /// </summary>
        /// <param name="browseServicesParam"></param>
        public BrowseServicesServer(IBrowseServicesParam browseServicesParam)
        {
            // A null argument fails here with ArgumentNullException rather than later inside a
            // list method.
            _browseServicesParam = browseServicesParam ?? throw new ArgumentNullException("browseServicesParam");
        }

        #region IBrowseServices support methods

        public List<CodeAndNameDTO> GetCountries()
        {
            CheckLicence();
            return _browseServicesParam.CountrySDAO.GetCountries();
        }

        public List<CodeAndNameDTO> GetDocumentLayouts(DocumentTypeEnum enumValue)
        {
            CheckLicence();
            // Each layout version becomes a pair whose Code is the layout name and whose Name is
            // "Yes" for the default layout and empty otherwise.
            return SYSDocumentLayoutVersionsFactory.Factory.Fetch((DocumentTypeEnum)(int)enumValue).Cast<SYSDocumentLayoutVersion>().Select(version => new CodeAndNameDTO(version.Layout, version.IsDefault ? "Yes" : string.Empty)).ToList();
        }

        [CacheResultByCompany]
        public List<CodeAndNameDTO> GetCurrencies()
        {
            CheckLicence();
            // Delegates to GetFinancialCurrencies, not GetCurrencies, on the currency data-access
            // object.
            return _browseServicesParam.CurrencySDAO.GetFinancialCurrencies();
        }

        public List<CodeAndNameDTO> GetAccountTypes()
        {
            CheckLicence();
            // Code is the enum member's name, because ToString on an enum gives its name. Name is
            // that same name with every occurrence of "TradingAccountType" removed.
            return Enum.GetValues(typeof(EnumTradingAccountType)).Cast<EnumTradingAccountType>().Select(value => new
            {
                Code = value,
                Description = Enum.GetName(typeof(EnumTradingAccountType), value).Replace("TradingAccountType", string.Empty)
            }).Select(a => new CodeAndNameDTO(a.Code.ToString(), a.Description)).ToList();
        }

        public List<CodeAndNameDTO> GetActiveStatus()
        {
            // A fixed two-entry list whose codes equal their names; it reads no Sage data.
            return new List<CodeAndNameDTO>
            {
                new CodeAndNameDTO
                {
                    Code  = "Active",
                    Name = "Active"
                },
                new CodeAndNameDTO
                {
                    Code = "Hidden",
                    Name = "Hidden"
                }
            };
        }

        public List<BureauDTO> GetCreditBureau()
        {
            CheckLicence();
            // Every credit bureau in the collection is copied into a BureauDTO with its name,
            // website, checking URL and default flag.
            return SYSCreditBureausFactory.Factory.CreateNew().Cast<SYSCreditBureau>().Select(creditBureau => new BureauDTO(creditBureau.Name, creditBureau.WebSite, creditBureau.CheckingURL, creditBureau.IsDefault)).ToList();
        }

        public List<CodeAndNameDTO> GetCreditPosition()
        {
            CheckLicence();
            // This follows the same pattern as document layouts: the Name field holds "Yes" only
            // for the default credit position.
            return SYSCreditPositionsFactory.Factory.CreateNew().Cast<SYSCreditPosition>().Select(creditPosition => new CodeAndNameDTO(creditPosition.Name, creditPosition.IsDefault ? "Yes" : string.Empty)).ToList();
        }

        /// <remarks>
        /// This uses static values and not dynamic ones because Sage200 is not set up for localisation in many areas so a localization
        /// library is not available to use - also keeps consistent with Sage200 desktop
        /// </remarks>
        public List<CodeAndNameDTO> GetOrderPriorities()
        {
            CheckLicence();
            // The first entry is an empty pair, so a blank priority can be chosen.
            var priorities = new List<CodeAndNameDTO> {new CodeAndNameDTO(string.Empty, string.Empty)};
            // Enumerable.Range(65, 26) yields 65 to 90, and Convert.ToChar turns these into 'A' to
            // 'Z'. The result has 27 entries: the blank one, then A through Z, each with an empty
            // Name.
            priorities.AddRange(from i in (IEnumerable<int>) Enumerable.Range(65, 26) select new CodeAndNameDTO((Convert.ToChar(i)).ToString(), string.Empty));
            return priorities;
        }

        public List<CodeAndNameDTO> GetPaymentTerms()
        {
            CheckLicence();
            // Enum.GetValues is called through the enum type. Code is the member name, and Name is
            // that name with "PaymentDueFrom" removed.
            return
                TraderPaymentDueFromEnum
                    .GetValues(typeof(TraderPaymentDueFromEnum))
                    .Cast<TraderPaymentDueFromEnum>().Select(value => new
                    {
                        Code = value.ToString(),
                        Description = Enum.GetName(typeof(TraderPaymentDueFromEnum), value).Replace("PaymentDueFrom", string.Empty)
                    }).Select(a => new CodeAndNameDTO {Code = a.Code, Name = a.Description}).ToList();
        }

        public List<CodeAndNameDTO> GetSalutations()
        {
            CheckLicence();
            var salutations = SalutationsFactory.Factory.CreateNew();
            // With ReadUncommitted, the query may read rows that other transactions have not yet
            // committed.
            salutations.IsolationLevel = IsolationLevel.ReadUncommitted;
            salutations.Query.AllowPaging = AllowPagingType.None;
            // Null items are skipped so that reading item.Code below cannot throw on them.
            var cleanSalutations = salutations.Cast<Salutation>().Where(item => item != null);
            return cleanSalutations.Select(item => new CodeAndNameDTO(item.Code, string.Empty)).ToList();
        }

        public List<CodeAndNameDTO> GetDocumentTypes()
        {
            CheckLicence();
            // There is one entry per InvoiceDocumentTypeEnum member name, carried in Name, while
            // Code is left empty.
            return Enum.GetNames(typeof (InvoiceDocumentTypeEnum)).Select(d => new CodeAndNameDTO(string.Empty, d)).ToList();
        }
        public List<ProjectCodeForBrowse> GetProjectCodes()
        {
            return _browseServicesParam.ProjectCodeSDAO.GetProjectCodes();
        }

        public List<AnalysisCodeMappingDTO> GetAnalysisCodeLabels(string getEntityClassName)
        {
            var analysisCodes = new List<AnalysisCodeMappingDTO>();

            // One DTO is produced per mapping for the given entity class name. It pairs the
            // friendly label with the underlying property name.
            foreach (AnalysisCodeMapping analysisCode in AnalysisCodeMappingCollection.GetAnalysisCodeMappingCollectionForClassName(getEntityClassName))
            {
                analysisCodes.Add(new AnalysisCodeMappingDTO
                {
                    FriendlyPropertyName = analysisCode.FriendlyPropertyName,
                    AnalysisCodePropertyName = analysisCode.PropertyName
                });
            }
            return analysisCodes;
        }

        public List<BankDTO> GetBanks()
        {
            CheckLicence();
            return _browseServicesParam.BankSDAO.GetBanks();
        }
        public List<CodeAndNameDTO> GetTaxTypes()
        {
            CheckLicence();
            return _browseServicesParam.TaxCodesAndTypesSDAO.GetTaxTypes();
        }
        public List<ProjectItemForBrowse> GetProjectItems(string projectCode, string pcType, bool asCostOrRevenue)
        {
            CheckLicence();
            // The comparison is exact and case-sensitive. "POP" maps to tagged order items and
            // "NL" to nominal ledger transactions. Only the NL case passes asCostOrRevenue
            // through; the other cases pass false.
            if (pcType == "POP")
                return _browseServicesParam.ProjectItemSDAO.GetProjectItems(projectCode, PCIntegrationOptionTypeEnum.efpoaeTaggedOrderItem, false);

            if (pcType == "NL")
                return _browseServicesParam.ProjectItemSDAO.GetProjectItems(projectCode, PCIntegrationOptionTypeEnum.efpoaeNominalLedgerTransaction, asCostOrRevenue);

            // Any other pcType, including null or lower-case "pop", falls through to tagged sales
            // invoice items.
            return _browseServicesParam.ProjectItemSDAO.GetProjectItems(projectCode, PCIntegrationOptionTypeEnum.efpoaeTaggedSalesInvoiceItem, false);
        }


        public virtual List<ProjectCodeForBrowse> GetProjectCodesForSOP(string accountNo)
        {
            CheckLicence();
            return _browseServicesParam.ProjectCodeSDAO.GetProjectCodesForSOP(accountNo);
        }

        /// <remarks>Some combinations of these values cannot be used within Sage200 e.g. POP does not support Card but SOP does</remarks>
        public List<CodeAndNameDTO> GetPaymentMethods()
        {
            CheckLicence();
            // The SOP ledger's card processing setting decides which payment methods the
            // collection holds. Code and Name are both set to the method name.
            var sysData = SOPLedgerFactory.Factory.Fetch();
            var paymentsMethodsForLedger = new SOPPaymentMethods(sysData.Setting.UseCardProcessing);
            return paymentsMethodsForLedger.Cast<SOPPaymentMethod>().Select(p => new CodeAndNameDTO(p.Name, p.Name)).ToList();
        }


        public List<CodeAndNameDTO> GetDiscountAndSurcharge()
        {
            CheckLicence();
            // Formatting with "D" makes Code the member's numeric value, so a member with value 2
            // gives Code "2". Name is the member name with "EnumDiscountOrSurchargeType" removed.
            return Enum.GetValues(typeof(DiscountOrSurchargeTypeEnum)).Cast<DiscountOrSurchargeTypeEnum>().Select(value => new
            {
                Code = value,
                Description = Enum.GetName(typeof(DiscountOrSurchargeTypeEnum), value).Replace("EnumDiscountOrSurchargeType", string.Empty)
            }).Select(p => new CodeAndNameDTO(p.Code.ToString("D"), p.Description)).ToList();
        }


        /// <inheritdoc/>
        public List<StockBrowseDTO> GetAdditionalCharges(string orderType)
        {
            CheckLicence();
            // Only the exact string "POP" selects purchase order charges; any other value,
            // including null, returns sales order charges.
            if (orderType == "POP")
            {
                return new POPAdditionalCharges().Cast<POPAdditionalCharge>().Select(c => new StockBrowseDTO(c.Code, c.Name)).ToList();
            }
            return new SOPAdditionalCharges().Cast<SOPAdditionalCharge>().Select(c => new StockBrowseDTO(c.Code, c.Name)).ToList();
        }
        #endregion

        #region Tax Code Methods
        /// <inheritdoc />
        public List<TaxCodeDTO> GetTaxCodes(TaxCodeFilter taxCodeFilter)
        {
            CheckLicence();
            // The filter is passed unchanged to the tax data-access object.
            return _browseServicesParam.TaxCodesAndTypesSDAO.GetTaxCodes(taxCodeFilter);
        }
        #endregion
    }
}
