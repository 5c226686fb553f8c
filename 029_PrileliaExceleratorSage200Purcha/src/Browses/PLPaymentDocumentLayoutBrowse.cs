/*
 * Configures the shared document layout browse for payment layouts: the constructor fixes the
 * document type and a name string, and FormCaption sets the form's caption.
 */
using Prilelia.Excelerator.Sage200.Browses.BaseBrowses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.PurchaseLedgerAllocation.Browses
{
    /// <summary>
    /// Document layout browse limited to the PLPayment document type.
    /// </summary>
    public class PLPaymentDocumentLayoutBrowse : DocumentLayoutBaseBrowse
    {
        public PLPaymentDocumentLayoutBrowse(IBrowseServiceParams browseServiceParams)
            : base(browseServiceParams, DocumentTypeEnum.PLPayment, "PL Payment")
        {
        }

        protected override string FormCaption => "PL Payment Layouts";
    }
}
