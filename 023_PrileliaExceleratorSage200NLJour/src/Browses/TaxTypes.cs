using Prilelia.Excelerator.Sage200.Browses;

namespace Prilelia.Excelerator.Sage200.NLJournals.Browses
{
    public class TaxTypes : ServiceCodeAndNameBrowse
    {
        /// <summary>
        /// Picking a tax type fills the cell with its name rather than its code.
        /// </summary>
        protected override bool PopulateFromName => true;

        protected override string FormCaption => "Tax Types";
    }
}
