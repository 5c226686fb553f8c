/*
 * Lists sales order document layouts by passing the SalesOrder document type and this class's own
 * name to the shared layout browse, and captions the form "Sales Orders Layouts".
 */
using Prilelia.Excelerator.Sage200.Browses.BaseBrowses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.Browses.SOP
{
    public class SODocumentLayoutBrowse:DocumentLayoutBaseBrowse
    {
        public SODocumentLayoutBrowse(IBrowseServiceParams browseServiceParams) 
            : base(browseServiceParams
                    , DocumentTypeEnum.SalesOrder, nameof(SODocumentLayoutBrowse))
        {
        }

        protected override string FormCaption => "Sales Orders Layouts";
    }
}
