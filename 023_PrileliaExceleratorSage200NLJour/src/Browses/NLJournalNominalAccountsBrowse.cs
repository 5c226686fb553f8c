/*
 * Nominal account browse for journal detail lines, built from the data and metadata delegates of
 * the nominal ledger browse services, which lets several accounts be picked at once without
 * removing the picked ones from the list.
 */
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types.NominalLedger;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.NLJournals.Browses
{
    public class NLJournalNominalAccountsBrowse : NominalAccountsForNominalAnalysis<NLJournalDetailDTO>
    {
        public NLJournalNominalAccountsBrowse(INLBrowseServiceParams browseServiceParams)
            : base(browseServiceParams.NLBrowseServices.NominalAccountsByFieldsAsObjects, browseServiceParams.NLBrowseServices.GetNominalAccountMetadata,
                browseServiceParams, "NLJournalsNominalAccounts")
        {
        }

        protected override bool DefaultMultiSelection => true;

        protected override bool RemoveOnSelected => false;

        /// <summary>
        /// The expression body builds a new mapping dictionary on every read.
        /// </summary>
        protected override Dictionary<string, string> RangesAndFieldsToPopulate => new NominalCodeRangeToFieldMappings().GetNominalCodeViewMappings<NLJournalDetailDTO>();
    }
}
