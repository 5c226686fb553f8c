/*
 * Nominal account browse that uses the metadata-driven browse base with multi-selection turned on.
 * Once the view model exists, the constructor installs a factory that builds
 * NominalAccountsDataServiceArgs. The factory reads InactiveAccounts and ExcludeNotForJournals
 * each time it runs, so changing them after construction affects later data requests. The nominal
 * account field is always added to the mandatory fields. Default columns follow a fixed order from
 * account number to balance. The selected-data fetch runs the synchronous data function on the
 * thread pool.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public class NominalAccountsNew : BrowseMetadataFeedBased
    {
        /// <summary>
        /// Defaults to true, so inactive accounts are included unless a caller sets this to false.
        /// </summary>
        public bool InactiveAccounts { get; set; } = true;

        public bool ExcludeNotForJournals { get; set; }

        public NominalAccountsNew(Func<BrowseGetDataArgs, List<object>> getDataFunc,
            Func<List<BrowseMetadata>> metadataFunc,
            IBrowseExceleratorBaseParams browseExceleratorBaseParams,
            string settingsFileName) : base(getDataFunc, metadataFunc, browseExceleratorBaseParams, settingsFileName)
        {
            AfterViewModelInitialise = delegate
            {
                // The lambda captures this, not the flag values, so values are read when the view
                // model requests data.
                ViewModel.CreateBrowseDataArgs = justFields =>
                    new NominalAccountsDataServiceArgs
                        (InactiveAccounts, justFields, ExcludeNotForJournals);

                return true;
            };
        }


        protected override bool GetAllowMultiSelection()
        {
            return true;
        }

        protected override List<string> MandatoryFields
        {
            get
            {
                var result = base.MandatoryFields;
                // Builds on the base list, so the nominal account field is always requested
                // alongside any base mandatory fields.
                result.AddRange(new[] { NominalAccountSchema.NominalAccount });
                return result;
            }
        }


        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSelectedDataFunc =>
                getDataArgs => Task.Run(() => GetDataFunc(getDataArgs));

        protected override IDictionary<string, int> SetDefaultFields(IEnumerable<BrowseMetadata> allFields)
        {
            // The numbers give column positions, so AccountNumber shows first and Balance sixth.
            var defaultFields = new Dictionary<string, int>
            {
                { "AccountNumber", 1 },
                { "AccountCostCentre", 2 },
                { "AccountDepartment", 3 },
                { "AccountName", 4 },
                { "AccountType", 5 },
                { "Balance", 6 }
            };

            return SetDefaultFieldsToList(allFields, defaultFields);
        }

        protected override bool DefaultMultiSelection => true;
    }
}
