/*
 * Nominal account browse for ledger detail rows. It passes its data and metadata delegates
 * straight to the nominal-analysis browse, and changes only two choices: several accounts can be
 * picked by default, and picked rows are not removed from the list.
 */
using System;
using System.Collections.Generic;
using Prilelia.DTO.Base.MetaData;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Excelerator.Sage200.Browses.Ledger
{
    public class NominalAccounts<TDetail> : NominalAccountsForNominalAnalysis<TDetail> where TDetail : LedgerDetailDTO
    {
        public NominalAccounts(Func<DTO.Base.Models.BrowseGetDataArgs, List<object>> getDataFunc,
            Func<List<BrowseMetadata>> metadataFunc,
            IBrowseExceleratorBaseParams browseExceleratorBaseParams, String settingsFileName) : 
            base(getDataFunc, metadataFunc, browseExceleratorBaseParams, settingsFileName)
        {
        }

        protected override bool DefaultMultiSelection => true;

        protected override bool RemoveOnSelected => false;
    }
}
