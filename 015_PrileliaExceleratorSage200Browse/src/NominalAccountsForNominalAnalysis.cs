/*
 * Nominal account browse for a nominal analysis holder type. Selected values go to the
 * range-to-field mappings for that type, and selection does not remove them.
 */
using System;
using System.Collections.Generic;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public class
        NominalAccountsForNominalAnalysis<TNominalAnalysis> : NominalAccountsNew
        where TNominalAnalysis : INominalAnalysisHolder
    {
        public NominalAccountsForNominalAnalysis(
            Func<BrowseGetDataArgs, List<object>> getDataFunc,
            Func<List<BrowseMetadata>> metadataFunc,
            IBrowseExceleratorBaseParams browseExceleratorBaseParams,
            string settingsFileName) : base(getDataFunc, metadataFunc, browseExceleratorBaseParams, settingsFileName)
        {
        }

        protected override bool RemoveOnSelected => false;

        /// <summary>
        /// A new mappings object is built on every read, and the generic type decides which
        /// holder's field mappings are returned.
        /// </summary>
        protected override Dictionary<string, string> RangesAndFieldsToPopulate =>
            new NominalCodeRangeToFieldMappings().GetNominalCodeViewMappings<TNominalAnalysis>();
    }
}
