/*
 * Answers sales invoice permission questions by checking one named form permission per ability
 * through the injected IAuthorisationCheck. NeedAccess combines the inherited CanAdd with
 * CanEnquire.
 */
using Prilelia.Sage200.Finance.Server.Validation.Ledger;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;

namespace Prilelia.Sage200.SLInvoices.Server
{
    public class SLInvoiceModuleAccessCheck : ModuleAccessCheckBase, ILedgerModuleAccessCheck
    {
        public SLInvoiceModuleAccessCheck(IAuthorisationCheck authorisationCheck)
            : base(authorisationCheck)
        {
        }



        public override bool CanAmend()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.SalesLedger.SalesInvoiceForm");
        }

        public bool CanCreateCreditNotes()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.SalesLedger.SalesCreditNoteForm");
        }

        public override bool CanEnquire()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.SalesLedger.TransactionEnquiryForm");
        }

        /// <summary>
        /// True when either the inherited CanAdd or CanEnquire returns true; CanAmend and
        /// CanCreateCreditNotes play no part here.
        /// </summary>
        public override bool NeedAccess()
        {
            return CanAdd() || CanEnquire();
        }

    }
}
