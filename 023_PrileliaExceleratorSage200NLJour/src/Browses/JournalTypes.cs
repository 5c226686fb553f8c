/*
 * Lists nominal journal types for a browse. The source-data delegate fetches them from the journal
 * API on a thread-pool task and boxes each one to object. The overridden properties set the
 * captions and show the description column but not the code column.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.NominalLedger;
using Prilelia.Excelerator.Core;
using Prilelia.Sage200.Finance.Types.NominalLedger;
using Prilelia.API.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.NLJournals.Browses
{
    public class JournalTypes : NewCodeAndNameItemsBrowse
    {
        private readonly INLJournalAPI _nlJournalAPI;

        public JournalTypes(IBrowseExceleratorBaseParams browseExceleratorBaseParams, INLJournalAPI nlJournalAPI) : base(browseExceleratorBaseParams, "NLJournalTypes")
        {
            // Rejecting null here means the data delegate never has to check the API before
            // calling it.
            _nlJournalAPI = nlJournalAPI ?? throw new ArgumentNullException(nameof(nlJournalAPI));
        }

        protected override string CodeCaption => "Types";
        protected override bool ShowDescription => true;
        protected override bool ShowCode => false;
        protected override string DescriptionCaption => "Journal Types";
        protected override bool DontFilterByEnteredValue => true;
        protected override string FormCaption => "Journal Types";
        /// <summary>
        /// The browse arguments are ignored, so every call fetches the full type list again.
        /// </summary>
        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSourceData =>
                                (_) => Task.Run(
                                () => _nlJournalAPI.GetJournalTypes()
                                .Select(x => (object)x)
                                .ToList());
    }
}
