/*
 * Lists tax types, taking its items from the server's GetTaxTypes method and showing them under
 * the caption Tax Types.
 */
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Types.Browse;

namespace Prilelia.Excelerator.Sage200.NLJournals.Browses
{
    public class TaxTypes : ServiceCodeAndNameBrowse
    {
        public TaxTypes(IBrowseServiceParams browseServiceParams)
            : base(browseServiceParams.BrowseServicesServer.GetTaxTypes, browseServiceParams, "NLJournalsTaxTypes")
        {
        }

        /// <summary>
        /// Set to true so the base's populate-from-name behaviour applies to this browse.
        /// </summary>
        protected override bool PopulateFromName => true;

        protected override string FormCaption => "Tax Types";
    }
}
