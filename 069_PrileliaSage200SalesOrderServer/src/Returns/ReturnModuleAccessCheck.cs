/*
 * Maps the add, amend and enquire rights for sales returns onto named permission checks, made
 * through the authorisation service the base class holds. Browsing is allowed exactly when
 * enquiring is.
 */
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;

namespace Prilelia.Sage200.SalesOrder.Server.Returns
{
    public class ReturnModuleAccessCheck : ModuleAccessCheckBase
    {
        public ReturnModuleAccessCheck(IAuthorisationCheck authorisationCheck) : base(authorisationCheck)
        {
        }
        public override bool CanAdd()
        {

            return _authorisationCheck.IsAllowed("Sage.MMS.SOP.EnterNewSalesReturnForm");

        }  
        public override bool CanAmend()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.SOP.AmendSalesReturnForm");

        } 
        public override bool CanEnquire()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.SOP.ViewSalesReturnForm");

        }
        /// <summary>
        /// Browse has no permission of its own, so changing the view permission also changes browse
        /// access.
        /// </summary>
        public override bool CanBrowse()
        {
            return CanEnquire();
        }
    }
}
