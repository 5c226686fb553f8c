using Prilelia.DTO.Base;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;

namespace Prilelia.Sage200.SalesOrder.Server
{
    /// <summary>
    /// Class which deals with security for the sales order module.
    /// </summary>
    public class SalesOrderModuleAccessCheck : ModuleAccessCheckBase
    {
        /// <summary>
        /// Creates an instance of this class given a single argument.
        /// </summary>
        /// <param name="authorisationCheck">An implementation for checking access rights in the object space (the client will in most cases call the server). The server passes an OPathAuthorisationCheck instance, while the client passes an OPathClientAuthorisationCheck instance which is independent of the device used.</param>
        public SalesOrderModuleAccessCheck(IAuthorisationCheck authorisationCheck)
            : base(authorisationCheck)
        {
        }

        /// <summary>
        /// Sage200 Security Administration group permission associated with the 
        /// menu option allowing users create new Sales Order.
        /// </summary>
        public override bool CanAdd()
        {
            // Adding an order is tied to the full order entry form permission.
            return _authorisationCheck.IsAllowed("Sage.MMS.SOP.EnterNewOrderFullForm");
        }

        /// <summary>
        /// Sage200 Security Administration group permission associated with the 
        /// menu option allowing users to amend Sales Order.
        /// </summary>
        public override bool CanAmend()
        {
            // Amending an order is tied to the order amend form permission.
            return _authorisationCheck.IsAllowed("Sage.MMS.SOP.AmendOrderForm");
        }

        /// <summary>
        /// Sage200 Security Administration group permission associated with the 
        /// menu option allowing users to enquire Sales Order.
        /// </summary>
        public override bool CanEnquire()
        {
            // Enquiry and browse share the sales order list permission, so granting one always
            // grants the other.
            return _authorisationCheck.IsAllowed("Sage.Desktop.Lists.SalesOrderDesktopListForm");
        }

        /// <summary>
        /// Sage200 Security Administration group permission associated with the 
        /// menu option allowing users to find Sales Order.
        /// </summary>
        public override bool CanBrowse()
        {
            // Browsing checks the same permission as enquiry.
            return _authorisationCheck.IsAllowed("Sage.Desktop.Lists.SalesOrderDesktopListForm");
        }

    }
}
