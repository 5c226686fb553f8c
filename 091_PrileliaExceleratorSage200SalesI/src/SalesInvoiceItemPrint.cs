using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Sage200.Finance.Server.Types.SalesInvoice;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.SalesInvoice
{
    /// <summary>
    /// Prints the sales ledger report for the customers of the invoices on the sheet; the
    /// purchase invoice module's PurchaseInvoiceItemPrint is its twin.
    /// </summary>
    public class SalesInvoiceItemPrint : LedgerItemPrint<SalesInvoiceDTO>
    {
        public SalesInvoiceItemPrint(IDocumentLayoutItemPrintParams layoutItemPrintParams, ILedgerAPI ledgerAPI)
            : base(layoutItemPrintParams, ledgerAPI)
        {
        }

        protected override string DefaultLayout { get; } = "sales\\Sales Ledger Transactions Report.report";

        protected override string BrowseSelectionCaption { get; } = "Sales Invoices";

        protected override string HelpPage { get; } = "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/sales-invoices-printing";
    }
}
