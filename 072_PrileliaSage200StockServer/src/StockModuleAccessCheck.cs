/*
 * Maps each stock module operation to a named permission key, checked through the authorisation
 * service held by the base class. Each override returns the result of IsAllowed for its key, or
 * combines other overrides.
 */
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;

namespace Prilelia.Sage200.Stock.Server
{
    public class StockModuleAccessCheck : ModuleAccessCheckBase
    {
        public StockModuleAccessCheck(IAuthorisationCheck authorisationCheck)
            : base(authorisationCheck)
        {
        }

        public override bool CanAdd()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.Stock.EnterNewItemForm");
        }

        public override bool CanAmend()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.Stock.AmendItemDetailsForm");
        }

        /// <summary>
        /// Delete has no permission key of its own, so any user who may amend may also delete.
        /// </summary>
        public override bool CanDelete()
        {
            return CanAmend();
        }

        public override bool CanEnquire()
        {
            return _authorisationCheck.IsAllowed("Sage.Desktop.Lists.StockControlDesktopListForm");
        }

        public override bool CanBrowse()
        {
            return _authorisationCheck.IsAllowed("Sage.Desktop.List.StockControlDesktopListForm");
        }

        /// <summary>
        /// Browse is not part of this check, so a user allowed only to browse gets false.
        /// </summary>
        public override bool NeedAccess()
        {
            return CanAdd() || CanAmend() || CanEnquire();
        }
    }
}
