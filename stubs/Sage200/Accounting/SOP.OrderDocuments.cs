// Stand-in for the Sage 200 SDK (not the real SDK): Sage.Accounting.SOP and Sage.Accounting.POP
// members that the sales order, quotation, return, invoicing, SOP invoice and purchase order servers call.
using Sage.ObjectStore;

namespace Sage.Accounting.SOP
{
    public partial class SOPOrderReturnLines
    {
        /// <summary>A line read with its document knows that document, so taking it off
        /// changes the document that is saved.</summary>
        internal override void OnLoaded(PersistentObject item) => item.OnAddedToParent(Parent);
    }

    public partial class SOPInvoiceOrder
    {
        /// <summary>An invoice or credit note entered through Invoicing is numbered as the
        /// invoice or credit note it posts.</summary>
        internal override string NumberCounter => InvoiceCreditType == SOPInvoiceCreditTypeEnum.EnumSOPInvoiceCreditTypeCreditNote ? "SOPCreditNoteNo" : "SOPInvoiceNo";
    }
}

namespace Sage.Accounting.SOP.Views
{
    public partial class SOPOrderItemView
    {
        /// <summary>The references a document carries for the CRM opportunity it belongs to.</summary>
        public virtual string ExternalReference { get; set; }
        public virtual string CRMReference { get; set; }
    }
}

namespace Sage.Accounting.POP
{
    public partial class POPOrderReturnLines
    {
        /// <summary>A line read with its document knows that document, so taking it off
        /// changes the document that is saved.</summary>
        internal override void OnLoaded(PersistentObject item) => item.OnAddedToParent(Parent);
    }
}
