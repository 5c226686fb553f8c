/*
 * Supplies the supplier-specific parts of the shared contact validation: how a role is attached to
 * a supplier contact, and how a role name is resolved among purchase contact roles.
 */
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Validation.Trader;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.SystemManager;
using Sage.Accounting.TradeLedger;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Supplier.Server.Validation
{
	public class SupplierContactValidator : ContactValidator
	{
		public SupplierContactValidator(IValidatorServiceAggregate validatorServiceAggregate) : base(validatorServiceAggregate)
		{
		}

		protected override TraderContactRole AddNewContactRole(
			TraderContact traderContact,
			SYSTraderContactRole newContactRole,
			RoleDTO roleDTO)
		{
			var supplierContact = (SupplierContact) traderContact;
			// The trader contact must be a SupplierContact or the cast throws. An unset
			// PreferredContact counts as not preferred.
			return supplierContact.ContactRoles.AddNew(
				supplierContact,
				newContactRole,
				roleDTO.PreferredContact.HasValue && roleDTO.PreferredContact.Value);
		}

		protected override SYSTraderContactRole GetSysTraderContactRole(string roleName)
		{
			// Only roles used for purchase contacts are searched, filtered by exact role name, and
			// the first match is returned.
			var roles = SYSTraderContactRolesFactory.Factory.FetchRolesUsedForPurchaseContacts(false);
			roles.Query.Filters.Add(new Filter("Role", roleName));
			return roles.First;
		}
	}
}
