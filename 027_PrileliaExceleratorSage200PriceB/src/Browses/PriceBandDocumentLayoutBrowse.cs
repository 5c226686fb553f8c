using Prilelia.Excelerator.Sage200.Browses.BaseBrowses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI.Browses
{
    /// <summary>
    /// Document layout browse fixed to the price band document type.
    /// </summary>
    public class PriceBandDocumentLayoutBrowse : DocumentLayoutBaseBrowse
    {
        public PriceBandDocumentLayoutBrowse(IBrowseServiceParams browseServiceParams) : base(browseServiceParams, DocumentTypeEnum.PriceBand, "PriceBand")
        {
        }

        protected override string FormCaption => "Price Band Layouts";
    }
}
