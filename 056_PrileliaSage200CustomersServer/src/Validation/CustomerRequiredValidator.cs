/*
 * Overrides the hooks of RequiredValidator for customers: creating a blank Sage customer, finding
 * one by account reference through ICustomerDAO, and finding or saving one by external id, which
 * is keyed by the "CustomerExternalIdColumn" setting. It also decides whether an existing customer
 * may be overwritten, based on whether the DTO names an external-id field.
 */
using Prilelia.API.Types;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Sage200.Finance.Server.Validation.Trader;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.DTO.Base;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.TradeLedger;

namespace Prilelia.Sage200.Customers.Server.Validation
{
    public class CustomerRequiredValidator : RequiredValidator<CustomerDTO>
    {
        private readonly ICustomerDAO _customerDAO;
        private readonly IItemByExternalId<Trader> _customerByExternalId;
        public CustomerRequiredValidator(ISageVersionProvider sageVersionProvider, ITraderModuleAccessCheck traderModuleAccessCheck, ICurrencySDAO currencySDAO, ICustomerDAO customerDAO, IItemByExternalId<Trader> customerByExternalId)
            : base(sageVersionProvider, traderModuleAccessCheck, currencySDAO)
        {
            // Both collaborators are checked here, so a missing dependency fails when the
            // validator is constructed rather than at the first lookup.
            Ensure.IsNotNull(nameof(customerDAO), customerDAO);
            Ensure.IsNotNull(nameof(customerByExternalId), customerByExternalId);
            _customerDAO = customerDAO;
            _customerByExternalId = customerByExternalId;
        }

        protected override string ExternalIdKey => "CustomerExternalIdColumn";

        protected override Trader CreateNewTrader()
        {
            return CustomerFactory.Factory.CreateNew();
        }

        protected override Trader FindTrader(string accountReference)
        {
            return _customerDAO.GetCustomerData(accountReference);
        }

        protected override ExternalIdResult<Trader> FindByExternalId(BusinessDTO dto)
        {
            // The flag is set just before each call rather than once in the constructor, so every
            // lookup and save runs with it true, even if other code changes it on the same
            // instance.
            _customerByExternalId.ValidationRequired = true;
            return _customerByExternalId.GetExistingItem(dto);
        }

        protected override bool SaveByExternalId(ExternalIdResult<Trader> dto)
        {
            _customerByExternalId.ValidationRequired = true;
            return _customerByExternalId.SaveExternalId(dto);
        }

        protected override bool OverwriteAllowed(CustomerDTO dto)
        {
            // With no external-id field named, overwriting is always allowed. For example,
            // ExternalIDFieldName "   " returns true even when CanOverWrite is false; otherwise
            // CanOverWrite alone decides.
            if (string.IsNullOrWhiteSpace(dto.ExternalIDFieldName))
            {
                return true;
            }

            return dto.CanOverWrite;
        }
    }
}
