/*
 * Document layout browse for nominal journals, which gives the shared layout base the OE4 document
 * type and a name and sets the form caption.
 */
using Prilelia.Excelerator.Sage200.Browses.BaseBrowses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.NLJournals.Browses
{
    public class NominalJournalDocumentLayoutBrowse : DocumentLayoutBaseBrowse
    {
        public NominalJournalDocumentLayoutBrowse(IBrowseServiceParams browseServiceParams) : base(browseServiceParams, DocumentTypeEnum.OE4, "NominalJournal")
        { }

        protected override string FormCaption => "Nominal Journal Layouts";
    }
}
