/*
 * Metadata-driven customer browse whose data queries carry a show-inactive flag. The four
 * constructors only forward their delegate sets to the base class. InitialiseViewModel then
 * installs a factory that builds each query's arguments from ShowInactive and the requested
 * fields. Reference, Name and ShortName are added to the mandatory fields, and ten account,
 * address and status fields make up the default layout.
 */
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Types.Browse;
using BrowseSchema = Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public class CustomersBrowse : BrowseMetadataFeedBased<ActiveBrowseGetDataArgs>
    {
        /// <summary>
        /// Read each time the view model builds query arguments, so a change affects the next data
        /// request, not rows already loaded.
        /// </summary>
        public bool ShowInactive
        {
            get;
            set;
        }

        /// <summary>
        /// Takes separate fast-selection and all-selection data functions plus a callback for the
        /// select-all case; the shorter overloads leave these out.
        /// </summary>
        public CustomersBrowse(Func<BrowseGetDataArgs, List<object>> getDataFunc, Func<List<BrowseMetadata>> metadataFunc, Func<BrowseGetDataArgs, List<object>> getFastSelDataFunc, Func<BrowseGetDataArgs, List<object>> getAllSelDataFunc, Action<BasicBrowseViewModel, int> ifAllMethodToInvoke, IBrowseExceleratorBaseParams browseExceleratorBaseParams, string settingsFileName)
            : base(getDataFunc, metadataFunc, getFastSelDataFunc, getAllSelDataFunc, ifAllMethodToInvoke, browseExceleratorBaseParams, settingsFileName)
        {
        }

        public CustomersBrowse(Func<BrowseGetDataArgs, List<object>> getDataFunc, Func<List<BrowseMetadata>> metadataFunc, Action<BasicBrowseViewModel, int> ifAllMethodToInvoke, IBrowseExceleratorBaseParams browseExceleratorBaseParams, string settingsFileName)
            : base(getDataFunc, metadataFunc, ifAllMethodToInvoke, browseExceleratorBaseParams, settingsFileName)
        {
        }

        public CustomersBrowse(Func<BrowseGetDataArgs, List<object>> getDataFunc, Func<List<BrowseMetadata>> metadataFunc, IBrowseExceleratorBaseParams browseExceleratorBaseParams, string settingsFileName)
            : base(getDataFunc, metadataFunc, browseExceleratorBaseParams, settingsFileName)
        {
        }

        public CustomersBrowse(Func<BrowseGetDataArgs, List<object>> getDataFunc, Func<List<BrowseMetadata>> metadataFunc, Func<BrowseGetDataArgs, List<object>> getSelDataFunc, IBrowseExceleratorBaseParams browseExceleratorBaseParams, string settingsFileName)
            : base(getDataFunc, metadataFunc, getSelDataFunc, browseExceleratorBaseParams, settingsFileName)
        {
        }

        protected override void InitialiseViewModel()
        {
            base.InitialiseViewModel();
            // The lambda reads ShowInactive when it runs, not when it is assigned; justFields is
            // the field list for that request.
            ViewModel.CreateBrowseDataArgs = (List<string> justFields) => { return new ActiveBrowseGetDataArgs(ShowInactive, justFields); };
            ViewModel.Caption = "Customers...";
        }

        protected override List<string> MandatoryFields
        {
            get
            {
                // Extends the base requirement, so the base mandatory fields come first and the
                // three customer schema fields follow.
                List<string> list = base.MandatoryFields;
                list.AddRange(new string[]
                {
                    BrowseSchema.CustomerSchema.Reference,
                    BrowseSchema.CustomerSchema.Name,
                    BrowseSchema.CustomerSchema.ShortName
                });
                return list;
            }
        }

        /// <summary>
        /// Ranks ten field names 1 to 10 for the default layout and passes them with allFields to
        /// SetDefaultFieldsToList, which builds the result.
        /// </summary>
        protected override IDictionary<string, int> SetDefaultFields(IEnumerable<BrowseMetadata> allFields)
        {
            Dictionary<string, int> dictionary = new Dictionary<string, int>
            {
                {
                  "CustomerAccountNumber",
                  1
                },
                {
                  "CustomerAccountName",
                  2
                },
                {
                  "CustomerAccountShortName",
                  3
                },
                {
                  "AddressLine1",
                  4
                },
                {
                  "AddressLine2",
                  5
                },
                {
                  "AddressLine3",
                  6
                },
                {
                  "AddressLine4",
                  7
                },
                {
                  "PostCode",
                  8
                },
                {
                  "AccountIsOnHold",
                  9
                },
                {
                  "CurrencySymbol",
                  10
                }
            };
            return SetDefaultFieldsToList(allFields, dictionary);
        }

        protected override bool RemoveOnSelected
        {
            get
            {
                return false;
            }
        }
    }
}
