/*
 * Customer browse that extends the base customers browse and builds the request used to fetch the
 * picked customers in full. The constructor gives the base class the sales ledger customer query
 * and metadata services. It also passes a delegate that casts the incoming args to
 * MasterDataServiceArgs and downloads through masterAPI. InitialiseViewModel installs a factory
 * that turns selected codes and requested fields into those args. That factory switches on each
 * download option only when the cached range group status holds a range with the matching tag.
 * AreAllRangesMapped checks those same cached ranges against the customer view field mappings.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Services;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Ranges;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Types.Interfaces;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Autofac;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.UI.ViewModels;

namespace Prilelia.Excelerator.Sage200.Customers.Browses
{
    public class CustomersBrowse : Sage200.Browses.CustomersBrowse, IMasterDownloadBrowse
    {
        /// <summary>
        /// The browse lists the customers; the customers picked are downloaded in full through
        /// the master API and handed to onSelected with the row to start at.
        /// </summary>
        public CustomersBrowse(ISLBrowseServiceParams slBrowseServiceParams, IMasterAPI<CustomerDTO> masterAPI,
            Action<BasicBrowseViewModel, int> onSelected, string settingsFileName)
            : base(slBrowseServiceParams.SLBrowseServices.CustomersByFieldsAsObjects, slBrowseServiceParams.SLBrowseServices.GetCustomerMetadata,
                slBrowseServiceParams.SLBrowseServices.CustomersByFieldsAsObjects, args => GetCustomerForAccountRef((Prilelia.Sage200.Types.Browse.MasterDataServiceArgs)args, masterAPI),
                onSelected, slBrowseServiceParams, settingsFileName)
        {
            // The method group binds to this instance, so the check uses this class's override of
            // RangesAndFieldsToPopulate.
            AreAllRangesMappedFunc = AreAllRangesMapped;
        }

        protected override void InitialiseViewModel()
        {
            // Runs first, so any CreateGetSelectedDataArgs the base sets is replaced by the
            // factory below.
            base.InitialiseViewModel();
            // The selected codes seed the MasterDataServiceArgs, and the field list is passed
            // unchanged to GetTheseFields.
            ViewModel.CreateGetSelectedDataArgs = new Func<List<object>, List<string>, TaskServiceArgs>((codes, flds) =>
            {
                var dataArgs = new Prilelia.Sage200.Types.Browse.MasterDataServiceArgs(codes);
                // Read once per call, so every tag test below sees the same snapshot of ranges.
                var rangeGroupStatus = RangeGroupStatusCache.GetData();
                // Each Include call below is made only when a range carrying the matching tag
                // exists. For example, if only Memo- and Address-tagged ranges exist, only
                // IncludeMemo and IncludeAddress run.
                var options = new CustomerDownloadOptions();

                if (rangeGroupStatus.RangeExistsWithTag(RangeTags.Contacts))
                    options.IncludeContacts();

                if (rangeGroupStatus.RangeExistsWithTag(RangeTags.Memo))
                    options.IncludeMemo();

                if (rangeGroupStatus.RangeExistsWithTag(RangeTags.Extra))
                    options.IncludeExtra();

                if (rangeGroupStatus.RangeExistsWithTag(RangeTags.Analysis))
                    options.IncludeAnalysisCodes();

                if (rangeGroupStatus.RangeExistsWithTag(RangeTags.Spare))
                    options.IncludeSpareData();

                if (rangeGroupStatus.RangeExistsWithTag(RangeTags.Address))
                    options.IncludeAddress();

                if (rangeGroupStatus.RangeExistsWithTag(RangeTags.CreditInfo))
                    options.IncludeCreditInfo();

                if (rangeGroupStatus.RangeExistsWithTag(RangeTags.TradingAccount))
                    options.IncludeTradingAccount();

                if (rangeGroupStatus.RangeExistsWithTag(RangeTags.CountryDetail))
                    options.IncludeCountryCode();

                if (rangeGroupStatus.RangeExistsWithTag(RangeTags.TaxCode))
                    options.IncludeDefaultTaxCode();

                if (rangeGroupStatus.RangeExistsWithTag(RangeTags.ContactTelephone))
                    options.IncludeContactTelephone();

                if (rangeGroupStatus.RangeExistsWithTag(RangeTags.ContactMobile))
                    options.IncludeContactMobile();

                if (rangeGroupStatus.RangeExistsWithTag(RangeTags.ContactFax))
                    options.IncludeContactFax();

                if (rangeGroupStatus.RangeExistsWithTag(RangeTags.ContactIsDefault))
                    options.IncludeContactIsDefault();

                if (rangeGroupStatus.RangeExistsWithTag(RangeTags.ContactEmail))
                    options.IncludeContactEmail();

                if (rangeGroupStatus.RangeExistsWithTag(RangeTags.ContactWebsite))
                    options.IncludeContactWebsite();

                if (rangeGroupStatus.RangeExistsWithTag(RangeTags.ContactRoleInfo))
                    options.IncludeContactRoleInfo();

                // Nominal code detail has no tag of its own; it is requested when any range maps
                // to DefaultNominalCode.Name or DefaultNominalCode.Description.
                if (rangeGroupStatus.PropertyExists<CustomerDTO>(x => x.DefaultNominalCode.Name) ||
                    rangeGroupStatus.PropertyExists<CustomerDTO>(x => x.DefaultNominalCode.Description)) 
                        options.IncludeDefaultNominalCodeDetail();

                dataArgs.DownloadOptions = options;
                dataArgs.GetTheseFields = flds;

                return dataArgs;
            });
        }

        protected override bool RemoveOnSelected => true;

        protected override bool DefaultMultiSelection => true;

        /// <summary>
        /// A check to determine whether, our browse setup will return all fields to be populated.
        /// </summary>
        /// <returns></returns>
        protected bool AreAllRangesMapped()
        {
            // Taken once before the loop, because each read of the property builds a new mapping
            // dictionary.
            var fieldsToBePopulated = RangesAndFieldsToPopulate;
            var retVal = true;
            foreach (var r in RangeGroupStatusCache.GetData().StatusList)
            {
                // Every cached range must have its property's full name as a key. One missing key
                // makes the result false, and an empty status list leaves it true.
                if (!fieldsToBePopulated.ContainsKey(r.PropertyName.FullName()))
                {
                    retVal = false;
                }
            }

            return retVal;
        }

        /// <summary>
        /// Rebuilt on every read; AreAllRangesMapped looks up its keys by full property names of
        /// CustomerDTO.
        /// </summary>
        protected override Dictionary<string, string> RangesAndFieldsToPopulate => new TradersRangeToFieldMappings().GetCustomerViewMappings<CustomerDTO>();

        private static List<object> GetCustomerForAccountRef(Prilelia.Sage200.Types.Browse.MasterDataServiceArgs dataArgs, IMasterAPI<CustomerDTO> masterAPI)
        {
            // The typed download result is cast and materialised to match the List<object> the
            // constructor's delegate must return.
            return masterAPI.Downloads(dataArgs).Cast<object>().ToList();
        }
    }
}
