/*
 * Answers invoicing permission questions by asking the injected authorisation check whether a
 * named form is allowed. Invoices and credit notes each have their own form keys for entering and
 * amending, and enquiry uses the invoicing list form.
 */
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;

namespace Prilelia.Sage200.Invoicing.Server
{
    public class InvoicingModuleAccessCheck : ModuleAccessCheckBase, IInvoicingModuleAccessCheck
    {
        public InvoicingModuleAccessCheck(IAuthorisationCheck authorisationCheck) : base(authorisationCheck)
        {
        }

        public bool CanAddCreditNote()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.Invoicing.EnterNewCreditNoteForm");
        }

        public bool CanAmendCreditNote()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.Invoicing.AmendCreditNoteForm");
        }

        public override bool CanAdd()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.Invoicing.EnterNewInvoiceForm");
        }

        public override bool CanAmend()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.Invoicing.AmendInvoiceForm");
        }

        public override bool CanEnquire()
        {
            // Enquiry permission is tied to the desktop list form rather than to an invoice form.
            return _authorisationCheck.IsAllowed("Sage.Desktop.Lists.InvoicingDesktopListForm");
        }
    }
}
