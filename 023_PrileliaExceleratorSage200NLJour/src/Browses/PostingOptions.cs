/*
 * Builds a picker for journal posting options that shows only a description column captioned
 * Options. Its items come from the journal API and are loaded on a background task.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Types.NominalLedger;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace Prilelia.Excelerator.Sage200.NLJournals.Browses
{
    public class PostingOptions : NewCodeAndNameItemsBrowse
    {
		readonly INLJournalAPI _nlJournalAPI;

		public PostingOptions(INLJournalAPI nLJournalAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams, "NLJournalPostingOptions")
		{
			// A null API is rejected at construction, so the loader in GetSourceData can't fail on
			// it later.
			_nlJournalAPI = nLJournalAPI ?? throw new ArgumentNullException(nameof(nLJournalAPI));
		}

        protected override string CodeCaption => "Types";

        protected override bool ShowDescription  => true;

        protected override bool ShowCode => false;

        protected override string DescriptionCaption => "Options";

        protected override bool DontFilterByEnteredValue => true;

        protected override string FormCaption => "Posting Options";

        /// <summary>
        /// Each load runs GetPostingOptions on a thread-pool task and boxes each option to object,
        /// because the base browse takes a list of object. The BrowseGetDataArgs are ignored.
        /// </summary>
        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSourceData => o =>
							Task.Run(() => _nlJournalAPI.GetPostingOptions().Select(x => (object)x).ToList());

    }
}
