/*
 * Maps customer permissions onto named ledger-form permissions checked through the injected
 * authorisation check. Several results are built from others, so changing one form name also
 * changes the dependent checks.
 */
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Finance.Server;
 
namespace Prilelia.Sage200.Customers.Server
{
    public class CustomerModuleAccessCheck : TraderModuleAccessCheck
    {
        public CustomerModuleAccessCheck(IAuthorisationCheck authorisation) : base(authorisation)
        {            
        }

        public override bool CanAdd()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.SalesLedger.EnterNewCustomerAccountForm");
        }
    
        public override bool CanAmend()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.SalesLedger.MaintainCustomerAccountForm");
        }

        public override bool CanDelete()
        {
            // Delete needs no permission of its own: any user who may amend may also delete.
            return CanAmend();
        }

        public override bool CanEnquire()
        {
            return _authorisationCheck.IsAllowed("Sage.Desktop.Lists.SalesLedgerDesktopListForm");
        }

        public override bool CanBrowse()
        {
            // Amend or enquiry rights allow browsing; add rights alone do not.
            return CanAmend() || CanEnquire();
        }

        public override bool NeedAccess()
        {
            // True if add, amend or enquire is allowed; status-change rights alone do not count.
            return CanAdd() || CanAmend() || CanEnquire();
        }

        public override bool CanAmendStatus()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.SalesLedger.MaintainCustomerStatusForm");
        }

        public override bool IsAllowed(string typeName)
        {
            return _authorisationCheck.IsAllowed(typeName);
        }
    }
}
