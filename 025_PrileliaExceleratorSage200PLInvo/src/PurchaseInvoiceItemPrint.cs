/*
 * Adapts the generic ledger-item printing base to purchase invoice records by supplying only their
 * default report layout, browse caption and help page, while the constructor passes its parameters
 * straight to the base.
 */
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.PLInvoice
{
    public class PurchaseInvoiceItemPrint : LedgerItemPrint<PLInvoiceDTO>
    {
        public PurchaseInvoiceItemPrint(
          IDocumentLayoutItemPrintParams layoutItemPrintParams,
          ILedgerAPI ledgerAPI)
          : base(layoutItemPrintParams, ledgerAPI)
        {
        }

        /// <summary>
        /// The doubled backslash is a C# string escape, so the value is a single-backslash folder
        /// and file path.
        /// </summary>
        protected override string DefaultLayout { get; } = "purchase\\Purchase Ledger Transactions Report.report";

        protected override string BrowseSelectionCaption { get; } = "Purchase Invoices";

        protected override string HelpPage { get; } = "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/purchase-invoices-printing";
    }
}
