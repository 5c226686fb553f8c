/*
 * Extends a base supplier browse so that the suppliers picked are fetched in full through the
 * master API. The constructor wires the base's fetch delegate to GetSupplierForAccountRef.
 * InitialiseViewModel installs a factory that turns the picked codes and fields into
 * MasterDataServiceArgs, with download options set by the range tags and properties the status
 * cache holds. AreAllRangesMapped, set as AreAllRangesMappedFunc, checks the cached status ranges
 * against the three DTO properties this browse can fill. Multiple selection is the default, and
 * RemoveOnSelected is true.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Sage200.Types.Browse;
using Prilelia.Sage200.Types.Interfaces;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
using Prilelia.Excelerator.Types.MetaData;

namespace Prilelia.Excelerator.Sage200.Suppliers
{
    public class SuppliersBrowse : Prilelia.Excelerator.Sage200.Browses.SuppliersBrowse, IMasterDownloadBrowse
    {
        /// <summary>
        /// The browse lists the suppliers; the suppliers picked are downloaded in full through the
        /// master API and handed to onSelected with the row to start at.
        /// </summary>
        public SuppliersBrowse(IPLBrowseServiceParams plBrowseServiceParams, IMasterAPI<SupplierDTO> masterAPI,
            Action<BasicBrowseViewModel, int> onSelected, string settingsFileName)
            : base(plBrowseServiceParams.PLBrowseServices.SuppliersByFieldsAsObjects, plBrowseServiceParams.PLBrowseServices.GetSupplierMetadata,
                plBrowseServiceParams.PLBrowseServices.SuppliersByFieldsAsObjects, args => GetSupplierForAccountRef((MasterDataServiceArgs)args, masterAPI),
                onSelected, plBrowseServiceParams, settingsFileName)
        {
            // Assigned only after the base constructor has run, so the base constructor itself
            // cannot use this check.
            AreAllRangesMappedFunc = AreAllRangesMapped;
        }

        /// <summary>
        /// Returns false at the first status range whose property full name is not a key of
        /// RangesAndFieldsToPopulate, and true when every one matches or the status list is empty.
        /// For example, ranges for AccountReference and Name give true, but adding one for
        /// CreditLimit gives false, since only three properties are mapped.
        /// </summary>
        protected bool AreAllRangesMapped()
        {
            // Read once, because the property builds a new dictionary on each get.
            var mappedRanges = RangesAndFieldsToPopulate;
            var statisRanges = RangeGroupStatusCache.GetData();

            var rs = statisRanges.StatusList;
            foreach (var r in rs)
            {
                if (!mappedRanges.ContainsKey(r.PropertyName.FullName()))
                {
                    return false;
                }
            }

            return true;
        }

        protected override bool RemoveOnSelected
        {
            get
            {
                return true;
            }
        }

        protected override bool DefaultMultiSelection
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// A fresh dictionary on each get, so a caller may change it without affecting later
        /// results. Keys are full SupplierDTO property names, and values are the matching browse
        /// schema columns.
        /// </summary>
        protected override Dictionary<string,string> RangesAndFieldsToPopulate 
        {
            get
            {
                return new Dictionary<string, string>
                {
                    { ExUtils.GetFullPropertyName<SupplierDTO>(x => x.AccountReference), SupplierSchema.Reference },
                    { ExUtils.GetFullPropertyName<SupplierDTO>(x => x.Name), SupplierSchema.Name },
                    { ExUtils.GetFullPropertyName<SupplierDTO>(x => x.ShortName), SupplierSchema.ShortName }
                };
            }
        }

        /// <summary>
        /// Passes the args straight to the master API and casts each downloaded DTO to object to
        /// fill the list. The constructor's lambda casts its argument to MasterDataServiceArgs, so
        /// any other argument type throws InvalidCastException.
        /// </summary>
        private static List<object> GetSupplierForAccountRef(MasterDataServiceArgs dataArgs, IMasterAPI<SupplierDTO> masterAPI)
        {
            return masterAPI.Downloads(dataArgs).Cast<object>().ToList();
        }

        /// <summary>
        /// Calls the base first and then sets CreateGetSelectedDataArgs, so this factory replaces
        /// any factory the base may have set.
        /// </summary>
        protected override void InitialiseViewModel()
        {
            base.InitialiseViewModel();

            ViewModel.CreateGetSelectedDataArgs = (codes, flds) => 
            {
                var serviceArgs = new MasterDataServiceArgs(codes);
                // The cache is read on each call rather than once at set-up, so the options follow
                // the ranges present when a selection is made.
                var statusCache = RangeGroupStatusCache.GetData();

                // Each tag found adds one section to the download. When no tag is found, none of
                // these Include calls is made.
                var dOptions = new SupplierDownloadOptions();
                if (statusCache.RangeExistsWithTag(RangeTags.ContactInfo))   dOptions.IncludeContacts();
                if (statusCache.RangeExistsWithTag(RangeTags.ContactMemo))   dOptions.IncludeMemo();
                if (statusCache.RangeExistsWithTag(RangeTags.ContactExtra))  dOptions.IncludeExtra();
                if (statusCache.RangeExistsWithTag(RangeTags.Analysis))      dOptions.IncludeAnalysisCodes();
                if (statusCache.RangeExistsWithTag(RangeTags.Spare))         dOptions.IncludeSpareData();
                if (statusCache.RangeExistsWithTag(RangeTags.ContactAddress))dOptions.IncludeAddress();
                if (statusCache.RangeExistsWithTag(RangeTags.ContactCredit)) dOptions.IncludeCreditInfo();
                if (statusCache.RangeExistsWithTag(RangeTags.Account))       dOptions.IncludeTradingAccount();
                if (statusCache.RangeExistsWithTag(RangeTags.ContactCountry))dOptions.IncludeCountryCode();
                if (statusCache.RangeExistsWithTag(RangeTags.ContactTax))    dOptions.IncludeDefaultTaxCode();
                if (statusCache.RangeExistsWithTag(RangeTags.ContactPhone))  dOptions.IncludeContactTelephone();
                if (statusCache.RangeExistsWithTag(RangeTags.ContactMobile)) dOptions.IncludeContactMobile();
                if (statusCache.RangeExistsWithTag(RangeTags.ContactFax))    dOptions.IncludeContactFax();
                if (statusCache.RangeExistsWithTag(RangeTags.ContactDefault))dOptions.IncludeContactIsDefault();
                if (statusCache.RangeExistsWithTag(RangeTags.ContactEmail))  dOptions.IncludeContactEmail();
                if (statusCache.RangeExistsWithTag(RangeTags.ContactWebsite))dOptions.IncludeContactWebsite();
                if (statusCache.RangeExistsWithTag(RangeTags.ContactRole))   dOptions.IncludeContactRoleInfo();

                // Nominal detail is requested when either the Name or the Description of the
                // default nominal code is present; the mappings class writes these as the dotted
                // names DefaultNominalCode.Name and DefaultNominalCode.Description.
                if (statusCache.PropertyExists<SupplierDTO>(x => x.DefaultNominalCode.Name) || 
                    statusCache.PropertyExists<SupplierDTO>(x => x.DefaultNominalCode.Description))
                {
                    dOptions.IncludeDefaultNominalCodeDetail();
                }

                serviceArgs.DownloadOptions = dOptions;
                serviceArgs.GetTheseFields = flds;
                return serviceArgs;
            };
        }
    }
}
