/*
 * Layout picker for purchase invoice documents. It sets up the shared document layout browse for
 * the purchase invoice document type under the "PurchaseLedger" name, and gives it a help page and
 * caption.
 */
using Prilelia.Excelerator.Sage200.Browses.BaseBrowses;
using Prilelia.Excelerator.Sage200.Browses.Ledger;
using Prilelia.Excelerator.Sage200.PLInvoice.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Excelerator.Sage200.Types.Browse;

namespace Prilelia.Excelerator.Sage200.PLInvoice.Browse
{
    /// <summary>
    /// Document layout browse.
    /// </summary>
    public class PurchaseInvoiceLayoutBrowse : DocumentLayoutBaseBrowse
    {
        public PurchaseInvoiceLayoutBrowse(IBrowseServiceParams browseServiceParams) : base(browseServiceParams, Prilelia.Sage200.Finance.Types.DocumentTypeEnum.PurchaseInvoice, "PurchaseLedger")
        {
            HelpPage = "https://help.product.example/articles/#!sage-200-excelerator-online-help-publication/purchase-invoices-printing";
        }

        protected override string FormCaption => "PurchaseLedger Layouts";
    }
}
