/*
 * Browse of document layouts for sales ledger invoices. The base class is given the SLInvoice
 * document type and the "SalesLedger" ledger name, and this class sets the help page and the
 * window caption.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Browses.BaseBrowses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.SalesInvoice.Browses
{
    public class SalesInvoiceLayoutBrowse : DocumentLayoutBaseBrowse
    {
        public SalesInvoiceLayoutBrowse(IBrowseServiceParams browseServiceParams
        ) : base(browseServiceParams, DocumentTypeEnum.SLInvoice, "SalesLedger")
        {
            HelpPage =
                "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/sales-invoices-printing";
        }

        protected override string FormCaption => "Sales Ledger Layouts";
    }
}
