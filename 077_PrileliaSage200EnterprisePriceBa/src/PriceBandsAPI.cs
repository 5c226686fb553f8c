/*
 * Exposes price band browse, lookup, delete and report printing to the client, with every data
 * method following one routing pattern. Each calls SageDetailsProvider.IsSageOnline(); when it is
 * true the call goes to BusinessServerAPI by method-name string through the ClientPortal and the
 * reply is cast with as, otherwise BusinessServerAPI is called directly. LicenceServiceFactory
 * builds one licence object per instance, chosen by IsExcelerator, and keeps it. Print hands a
 * list of codes to ReportHelper, whose callback fills the report criteria from KeyCriteria and
 * IgnorableCriterias.
 */
using System.Collections.Generic;
using Prilelia.API.Framework.Licence;
using Prilelia.API.Framework.Tasks;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Core;
using Prilelia.Sage200.Finance.Helper;
using Fin = Prilelia.Sage200.Finance;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.PriceBands.Server;
using Prilelia.Sage200.Security.Helper;
using Prilelia.Sage200.Server.Types.Helpers;
using Prilelia.Sage200.Server.Types.Licence;
using Prilelia.Sage200.Types.Helpers;
using PReports = Sage.Accounting.Reporting;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Types.PriceBands;

namespace Prilelia.Sage200Enterprise.PriceBands
{
    public class PriceBandsAPI : BusinessAPI<PriceBandsServerAPI>, IPriceBandsAPI
    {
        /// <summary>
        /// Filled on the first LicenceServiceFactory call and returned on every later call from
        /// this instance.
        /// </summary>
        private LicenceService _apiLicence;

        public List<PriceBandBrowseDTO> GetPriceBandsBrowse(BrowseGetDataArgs dataArgs)
        {
            if (SageDetailsProvider.IsSageOnline())
            {
                // The string must match a public method name on the server API; the as cast yields
                // null instead of throwing if the reply is not a List<PriceBandBrowseDTO>.
                return Sage.ObjectStore.ClientPortal.Portal.CallMethod(BusinessServerAPI, "GetPriceBandsBrowse",
                    new object[] {dataArgs}) as List<PriceBandBrowseDTO>;
            }
            
            // When not online, the same server method runs in process with no portal hop.
            return BusinessServerAPI.GetPriceBandsBrowse(dataArgs);
            }

        [CacheResultByCompany]
        public List<CodeAndNameDTO> GetPriceBandTypes()
        {
            if (SageDetailsProvider.IsSageOnline())
            {
                return Sage.ObjectStore.ClientPortal.Portal.CallMethod(BusinessServerAPI, "GetPriceBandTypes", null) as List<CodeAndNameDTO>;
            }

            return BusinessServerAPI.GetPriceBandTypes();
            }

        [CacheResultByCompany]
        public List<CodeAndNameDTO> GetSellingPriceTerms()
        {
            if (SageDetailsProvider.IsSageOnline())
            {
                return Sage.ObjectStore.ClientPortal.Portal.CallMethod(BusinessServerAPI, "GetSellingPriceTerms", null) as List<CodeAndNameDTO>;
            }

            return BusinessServerAPI.GetSellingPriceTerms();
            }

        public List<PriceBandsDTO> GetPriceBandsForCodes(PriceBandsDataServiceArgs dataArgs)
        {
            if (SageDetailsProvider.IsSageOnline())
            {
                return Sage.ObjectStore.ClientPortal.Portal.CallMethod(BusinessServerAPI, "GetPriceBandsForCodes",
                    new object[] {dataArgs}) as List<PriceBandsDTO>;
            }
            
            return BusinessServerAPI.GetPriceBandsForCodes(dataArgs);
            }
        
        public List<LinkedCustomerBrowseDTO> GetLinkedCustomers()
        {
            if (SageDetailsProvider.IsSageOnline())
            {
                return Sage.ObjectStore.ClientPortal.Portal.CallMethod(BusinessServerAPI, "GetLinkedCustomers", null) as List<LinkedCustomerBrowseDTO>;
            }
            
            return BusinessServerAPI.GetLinkedCustomers();
            }

        public List<PriceBandsDTO> GetPriceBandByParameters(PriceBandsDataServiceArgs dataArgs)
        {
            if (SageDetailsProvider.IsSageOnline())
            {
                // The portal name here is GetPriceBandsByParameters, plural, which matches the
                // direct call below rather than this wrapper's own name.
                return Sage.ObjectStore.ClientPortal.Portal.CallMethod(BusinessServerAPI, "GetPriceBandsByParameters",
                    new object[] {dataArgs}) as List<PriceBandsDTO>;
            }
            
            return BusinessServerAPI.GetPriceBandsByParameters(dataArgs);
            }

        public List<PriceBandDeleteParameter> Delete(List<PriceBandDeleteParameter> parameters)
        {
            if (SageDetailsProvider.IsSageOnline())
            {
                return Sage.ObjectStore.ClientPortal.Portal.CallMethod(BusinessServerAPI, "Delete",
                    new object[] {parameters}) as List<PriceBandDeleteParameter>;
            }
            
            return BusinessServerAPI.Delete(parameters);
            }

        public List<CodeAndNameDTO> GetCurrencies()
        {
            if (SageDetailsProvider.IsSageOnline())
                return Sage.ObjectStore.ClientPortal.Portal.CallMethod(BusinessServerAPI, "GetCurrencies", null) as List<CodeAndNameDTO>;

            return BusinessServerAPI.GetCurrencies();
        }

        public PriceBandsBaseDTO PopulatePriceBandsDetails(PriceBandsBaseDTO dto)
        {
            // Likewise, the wrapper is named PopulatePriceBandsDetails but the remote method name
            // is PopulatePriceBandDetails, matching the direct call below.
            if (SageDetailsProvider.IsSageOnline())
                return Sage.ObjectStore.ClientPortal.Portal.CallMethod(BusinessServerAPI, "PopulatePriceBandDetails",
                    new object[] { dto }) as PriceBandsBaseDTO;

            return BusinessServerAPI.PopulatePriceBandDetails(dto);
        }

        protected override LicenceService LicenceServiceFactory()
        {
            // The null check means the choice is made once; a later change to IsExcelerator does
            // not swap the cached licence.
            if (_apiLicence == null)
            {
                if (IsExcelerator)
                    _apiLicence = new PriceBandsExLicence();
                else
                    _apiLicence = new PriceBandsLicence();
            }

            return _apiLicence;
        }

        /// <summary>
        /// Report printing method
        /// </summary>
        public bool Print(List<string> bankCodes, string useLayout)
        {
            // A null or empty list counts as success: it returns true and no report is started.
            if (bankCodes == null || bankCodes.Count == 0)
                return true;

            var reportHelper = new ReportHelper();

           
            // PrintItems takes a List<object>, so each code string is copied across; the callback
            // below does not read this list's contents.
            var sageItems = new List<object>();

           
            foreach (var bank in bankCodes)
            {
                sageItems.Add(bank);
            }

            // The delegate receives the report's Criteria; it ignores its objs argument and reads
            // the captured bankCodes instead.
            return reportHelper.PrintItems(sageItems, useLayout, delegate(PReports.Criteria criteria, List<object> objs)
            {
                // Adds one criterion named by KeyCriteria ("PriceBand") whose values are every
                // supplied code, so ["A","B"] becomes object[] {"A","B"}.
                var keyCriterion = criteria.Add();
                keyCriterion.Name = KeyCriteria;
                    
                var bankCodesNew = new List<object>();

                foreach (var bank in bankCodes)
                {
                    bankCodesNew.Add(bank);
                }

                keyCriterion.Values = bankCodesNew.ToArray();
                
                // The property builds a fresh list on each get, and these names are passed to
                // AddBlankCriterion along with the criteria.
                var ignorables = IgnorableCriterias;
                    reportHelper.AddBlankCriterion(criteria, ignorables);          
            });
        }

        /// <summary>
        /// A new list is returned on every read, so a caller that edits it cannot change what the
        /// next caller sees.
        /// </summary>
        public List<string> IgnorableCriterias
        {
            get
            {
                return new List<string>
                {
                    "UseStandard",
                    "ProductGroupCode",
                    "StockItemCode",
                    "PriceBandCurrency",
                    "PriceBand",
                    "SearchValueID_1",
                    "SearchValueID_2",
                    "SearchValueID_3"
                };
            }
        }


        /// <summary>
        /// Name of the report criterion that carries the selected codes in Print.
        /// </summary>
        public string KeyCriteria
        {
            get { return "PriceBand"; }
        }
    }
}
