/*
 * Decides which receipt module actions the current user may take by asking the authorisation
 * check, passed to the base class, whether a named form is allowed. Adding, and with it the
 * NeedAccess answer, comes from the base class's CanAdd; amending maps to the taxable receipt form
 * and enquiring to the cash book transaction enquiry form.
 */
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;

namespace Prilelia.Sage200.CBReceipts.Server
{
    public class CBReceiptsModuleAccessCheck : ModuleAccessCheckBase
    {
        #region Constructor
        public CBReceiptsModuleAccessCheck(IAuthorisationCheck authorisationCheck) : base(authorisationCheck)
        {
        }
        #endregion

        #region Implementation of IModuleAccessCheck

        public override bool NeedAccess()
        {
            return CanAdd();
        }

        public override bool CanAmend()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.NominalLedger.TaxableReceiptForm");
        }

        public override bool CanEnquire()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.CashBook.TransactionEnquiryForm");
        }
        #endregion
    }
}
