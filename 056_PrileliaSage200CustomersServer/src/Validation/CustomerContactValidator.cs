/*
 * Supplies the customer side of the shared contact validator: attaching a role to a customer
 * contact, and looking up a system contact role by name.
 */
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Validation.Trader;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.SystemManager;
using Sage.Accounting.TradeLedger;
using Sage.ObjectStore;

// ReSharper disable once CheckNamespace
namespace Prilelia.Sage200.Customers.Server.Validation
{
    public class CustomerContactValidator : ContactValidator
    {
        public CustomerContactValidator(IValidatorServiceAggregate validatorServiceAggregate) :
            base(validatorServiceAggregate)
        {
        }

        protected override TraderContactRole AddNewContactRole(TraderContact traderContact,
            SYSTraderContactRole newContactRole, RoleDTO roleDTO)
        {
            // The system role is flagged for customer accounts before it is added to the contact's
            // roles.
            newContactRole.UseForCustomerAccounts = true;
            // The trader contact must be a CustomerContact or the cast throws; a null
            // PreferredContact is treated as not preferred.
            return ((CustomerContact)traderContact).ContactRoles.AddNew((CustomerContact)traderContact, newContactRole,
                roleDTO.PreferredContact != null && roleDTO.PreferredContact.Value);
        }

        protected override SYSTraderContactRole GetSysTraderContactRole(string roleName)
        {
            var traderContacts =
                SYSTraderContactRolesFactory.Factory.FetchRolesUsedForSalesContacts(false);
            // Narrows the sales-contact roles to those whose Role column matches the name, and
            // returns the first match.
            traderContacts.Query.Filters.Add(new Filter("Role", roleName));
            return traderContacts.First;
        }
    }
}
