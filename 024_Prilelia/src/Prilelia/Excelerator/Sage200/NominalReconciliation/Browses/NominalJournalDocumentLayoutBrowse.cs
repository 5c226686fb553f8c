using Prilelia.Excelerator.Sage200.Browses.BaseBrowses;
using Prilelia.Excelerator.Sage200.Types.Browse;

using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.NominalReconciliation.Browses
{
    /// <summary>
    /// This class uses <see cref="BaseBrowses.DocumentLayoutBaseBrowse" /> as a basis for implementation for the Excelerator implementation of the Sage
    /// Nominal Journal Document Layouts.
    /// </summary>
    public class NominalJournalDocumentLayoutBrowse : DocumentLayoutBaseBrowse
    {
        /// <summary>
        /// Fixes the document type to NominalJournal and uses "NominalJournal" as the settings name
        /// passed to the base browse.
        /// </summary>
        public NominalJournalDocumentLayoutBrowse( IBrowseServiceParams browseServiceParams )
            : base( browseServiceParams, DocumentTypeEnum.NominalJournal, "NominalJournal" )
        {
        }

        protected override string FormCaption => "Nominal Journal Layouts";
    }
}
