using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.PurchaseLedgerAllocation.Server
{
    /// <summary>
    /// Access Control for Purchase Ledger Allocation
    /// </summary>
    public class PurchaseLedgerAllocationModuleAccessChecks : ModuleAccessCheckBase
    {
        /// <summary>
        /// Create a new instance of ModuleAccessCheckBase
        /// </summary>
        public PurchaseLedgerAllocationModuleAccessChecks(IAuthorisationCheck authorisationCheck)
            : base(authorisationCheck)
        {
        }

        /// <summary>
        /// Check the user is allowed to view the Purchase Payments window
        /// </summary>
        public override bool CanEnquire()
        {
            // Viewing depends on the Purchase Payments form permission, not the allocation entry
            // form.
            return _authorisationCheck.IsAllowed("Sage.MMS.PurchaseLedger.PurchasePaymentForm");
        }

        /// <summary>
        /// Access is granted when the user can either add or view. Amend and delete are not checked
        /// here.
        /// </summary>
        public override bool NeedAccess()
        {
            return (CanAdd() || CanEnquire());
        }

        /// <summary>
        /// Check the user is allowed to amend the Supplier Allocation Entry window
        /// </summary>
        public override bool CanAmend()
        {
            // Amend and add share the same form permission, so they cannot be granted separately.
            return _authorisationCheck.IsAllowed("Sage.MMS.PurchaseLedger.SupplierAllocationEntryForm");
        }

        /// <summary>
        /// Check the user is allowed to add a Supplier Allocation Entry window
        /// </summary>
        public override bool CanAdd()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.PurchaseLedger.SupplierAllocationEntryForm");
        }

        /// <summary>
        /// Check the user is allowed to delete an Supplier Allocation Entry
        /// Default, allow Delete if user can Add
        /// </summary>
        public override bool CanDelete()
        {
            // Delete follows the add permission, so revoking add also revokes delete.
            return CanAdd();
        }
    }
}
