/*
 * Answers the supplier permission questions by asking the injected authorisation check about
 * single Sage form names, then builds the compound rights (delete, browse, any access) from those
 * answers, so changing one form name changes every right derived from it.
 */
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Server.Types.Interfaces;

namespace Prilelia.Sage200.Supplier.Server
{
    /// <summary>
    /// Maps each supplier action onto a Sage form permission, so a user's rights here follow their
    /// access to the matching Sage screens.
    /// </summary>
    public class SupplierModuleAccessCheck : TraderModuleAccessCheck
    {
        public SupplierModuleAccessCheck(IAuthorisationCheck authorisation) : base(authorisation)
        {
        }

        public override bool CanAdd()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.PurchaseLedger.EnterNewSupplierAccountForm");
        }

        public override bool CanAmend()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.PurchaseLedger.MaintainSupplierAccountForm");
        }

        public override bool CanDelete()
        {
            // Deleting has no form of its own: a user who can amend suppliers can also delete
            // them.
            return CanAmend();
        }

        public override bool CanEnquire()
        {
            return _authorisationCheck.IsAllowed("Sage.Desktop.Lists.PurchaseLedgerDesktopListForm");
        }

        public override bool CanBrowse()
        {
            return CanAmend() || CanEnquire();
        }

        public override bool NeedAccess()
        {
            // Amending status alone does not count, so a user who has only the status form gets no
            // module access.
            return CanAdd() || CanAmend() || CanEnquire();
        }

        public override bool CanAmendStatus()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.PurchaseLedger.MaintainSupplierStatusForm");
        }

        public override bool IsAllowed(string typeName)
        {
            return _authorisationCheck.IsAllowed(typeName);
        }
    }
}
