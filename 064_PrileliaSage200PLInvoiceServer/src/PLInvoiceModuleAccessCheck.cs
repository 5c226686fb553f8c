/*
 * Maps purchase-ledger operations to authorisation checks. Each method asks the injected check
 * whether a named form is allowed, or reuses another permission method.
 */
using Prilelia.Sage200.Finance.Server.Validation.Ledger;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;

namespace Prilelia.Sage200.PLInvoice.Server
{
    public class PLInvoiceModuleAccessCheck : ModuleAccessCheckBase, ILedgerModuleAccessCheck
    {
        public PLInvoiceModuleAccessCheck(IAuthorisationCheck authorisationCheck)
            : base(authorisationCheck)
        {
        }

        public override bool CanEnquire()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.PurchaseLedger.TransactionEnquiryForm");
        }

        public override bool NeedAccess()
        {
            // Access is needed if the user can either add or enquire; CanAdd comes from the base
            // class and is not overridden here.
            return CanAdd() || CanEnquire();
        }

        public bool CanCreateCreditNotes()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.PurchaseLedger.PurchaseCreditNoteForm");
        }

        public override bool CanAmend()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.PurchaseLedger.PurchaseInvoiceForm");
        }

        public override bool CanDelete()
        {
            // Deleting reuses the add permission instead of checking a form of its own, so anyone
            // who can add can also delete.
            return CanAdd();
        }
    }
}
