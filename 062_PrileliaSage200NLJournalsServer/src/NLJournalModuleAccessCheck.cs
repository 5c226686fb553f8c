/*
 * Decides journal permissions by asking the authorisation check about named Sage forms: enquiry
 * needs the transaction enquiry form, and amending needs the current-year journal entry form.
 */
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;

namespace Prilelia.Sage200.NLJournals.Server
{
    public class NLJournalModuleAccessCheck : ModuleAccessCheckBase
    {
        public NLJournalModuleAccessCheck(IAuthorisationCheck authorisationCheck) : base(authorisationCheck)
        {
        }

        public override bool CanEnquire()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.NominalLedger.TransactionEnquiryForm");
        }

        public override bool NeedAccess()
        {
            // Access counts as needed when the inherited add check or the enquiry check passes;
            // amend rights alone do not count.
            return CanAdd() || CanEnquire();
        }

        public override bool CanAmend()
            => _authorisationCheck.IsAllowed("Sage.MMS.NominalLedger.JournalEntryCurrentYearForm");
    }
}
