using Prilelia.DTO.Base;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;

namespace Prilelia.Sage200.SalesOrder.Server
{
    /// <summary>
    /// Quotation security
    /// </summary>
    public class QuotationsModuleAccessCheck : ModuleAccessCheckBase
    {
        /// <summary>
        /// Creates an instance of this class given a single argument.
        /// </summary>
        /// <param name="authorisationCheck">An implementation for checking access rights in the object space.</param>
        public QuotationsModuleAccessCheck(IAuthorisationCheck authorisationCheck)
            : base(authorisationCheck)
        {
        }

        /// <summary>
        /// Sage200 Security Administration group permission associated with the 
        /// menu option allowing users create new Quotations.
        /// </summary>
        public override bool CanAdd()
        {
            // Adding a quotation needs the same permission as the menu entry for a new quotation.
            return _authorisationCheck.IsAllowed("Sage.MMS.SOP.EnterNewQuotationForm");
        }

        /// <summary>
        /// Sage200 Security Administration group permission associated with the 
        /// menu option allowing users to amend Quotations.
        /// </summary>
        public override bool CanAmend()
        {
            // Amending a quotation needs the same permission as the quotation amend menu entry.
            return _authorisationCheck.IsAllowed("Sage.MMS.SOP.AmendQuotationForm");
        }

        /// <summary>
        /// Quotation enquiry uses the sales order list permission, so any user who can open that
        /// list can also enquire on quotations.
        /// </summary>
        public override bool CanEnquire()
        {
            return _authorisationCheck.IsAllowed("Sage.Desktop.Lists.SalesOrderDesktopListForm");
        }
    }
}
