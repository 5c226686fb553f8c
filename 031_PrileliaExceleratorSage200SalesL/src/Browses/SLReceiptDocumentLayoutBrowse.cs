/*
 * Document layout browse for sales ledger receipts.
 */
using Prilelia.Excelerator.Sage200.Browses.BaseBrowses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.SalesLedgerAllocation.Browses
{
    /// <summary>
    /// Fixed to `DocumentTypeEnum.SLReceipt`, and the base gets the label "SL Receipt".
    /// </summary>
    public class SLReceiptDocumentLayoutBrowse  : DocumentLayoutBaseBrowse
    {
        public SLReceiptDocumentLayoutBrowse(IBrowseServiceParams browseServiceParams) 
            : base(browseServiceParams, DocumentTypeEnum.SLReceipt, "SL Receipt")
        {

        }

        protected override string FormCaption => "SL Receipt Layouts";
    }
}
