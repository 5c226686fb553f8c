/*
 * Answers purchase order permission questions by passing a fixed form identifier to the injected
 * authorisation check, one identifier per question, and derives the overall need for access from
 * three of those answers.
 */
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;

namespace Prilelia.Sage200.Finance.Server
{
    /// <summary>
    /// Object to hold and conduct standard module access check for Purchase Order Module
    /// </summary>
    public class POModuleAccessCheck : ModuleAccessCheckBase
    {
        /// <inheritdoc/>
        public POModuleAccessCheck(IAuthorisationCheck authorisationCheck)
            : base(authorisationCheck) { }

        /// <inheritdoc/>
        public override bool CanAdd()
        {
            // Each result comes straight from IsAllowed for its identifier, with nothing stored,
            // so every call repeats the check.
            return _authorisationCheck.IsAllowed(
                "Sage.MMS.POP.EnterNewOrderForm"
            );
        }

        /// <inheritdoc/>
        public override bool CanAmend()
        {
            return _authorisationCheck.IsAllowed(
                "Sage.MMS.POP.AmendOrderForm"
            );
        }

        /// <inheritdoc/>
        public override bool CanEnquire()
        {
            return _authorisationCheck.IsAllowed(
                "Sage.MMS.POP.ViewPurchaseOrderForm"
            );
        }

        /// <inheritdoc/>
        public override bool CanBrowse()
        {
            return _authorisationCheck.IsAllowed(
                "Sage.Desktop.Lists.PurchaseOrderDesktopListForm"
            );
        }

        /// <inheritdoc/>
        public override bool NeedAccess()
        {
            // Browse permission is left out, so browse rights alone grant no access; the ||
            // operator short-circuits, so once CanAdd returns true the other two checks are not
            // called.
            return CanAdd() || CanAmend() || CanEnquire();
        }
    }
}
