/*
 * Maps this module's access questions onto named permission checks, made through the authorisation
 * check that the base class holds.
 */
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;

namespace Prilelia.Sage200.SalesLedgerAllocation.Server
{
    public class SalesLedgerAllocationModuleAccessChecks : ModuleAccessCheckBase
    {
        public SalesLedgerAllocationModuleAccessChecks(IAuthorisationCheck authorisationCheck)
            : base(authorisationCheck)
        {
        }

        public override bool CanEnquire()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.SalesLedger.SalesReceiptForm");
        }

        /// <summary>
        /// Either the allocation-entry permission or the receipt-form permission is enough to grant
        /// access to the module.
        /// </summary>
        public override bool NeedAccess()
        {
            return CanAdd() || CanEnquire();
        }

        public override bool CanAmend()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.SalesLedger.CustomerAllocationEntryForm");
        }

        public override bool CanAdd()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.SalesLedger.CustomerAllocationEntryForm");
        }

        /// <summary>
        /// Deletion uses the same permission as adding, so the two cannot be granted separately.
        /// </summary>
        public override bool CanDelete()
        {
            return CanAdd();
        }
    }
}
