/*
 * Bundles several lookup data-access objects into one read-only parameter object, so a browse
 * service can take a single constructor argument instead of many. Every reference the object
 * exposes is checked for null once in the constructor and cannot be reassigned afterwards, so
 * consumers can read the properties without further null checks.
 */
using System;
using Prilelia.Sage200.Finance.Server.CustomerDeliveryAddress;
using Prilelia.Sage200.Finance.Server.POP;
using Prilelia.Sage200.Finance.Server.ProjectAccounting;

namespace Prilelia.Sage200.Finance.Server.CoreBrowse
{
    public class BrowseServicesParam : IBrowseServicesParam
    {
        /// <summary>
        /// The stored arguments are checked in assignment order, and the first null one throws
        /// ArgumentNullException naming it. A misconfigured registration therefore fails when this
        /// object is built rather than when a property is first read.
        /// </summary>
        public BrowseServicesParam(ICountrySDAO countrySDAO, IPurchaseOrderSDAO purchaseOrderSDAO,
            ICurrencySDAO currencySDAO, IBankSDAO bankSDAO, ITaxCodesAndTypesSDAO taxCodesAndTypesSDAO,
            IProjectItemSDAO projectItemSDAO, IProjectCodeSDAO projectCodeSDAO, ICustomerDeliveryAddressDAO customerDeliveryAddressDAO)
        {
            CountrySDAO = countrySDAO ?? throw new ArgumentNullException(nameof(countrySDAO));
            CurrencySDAO = currencySDAO ?? throw new ArgumentNullException(nameof(currencySDAO));
            BankSDAO = bankSDAO ?? throw new ArgumentNullException(nameof(bankSDAO));
            TaxCodesAndTypesSDAO = taxCodesAndTypesSDAO ?? throw new ArgumentNullException(nameof(taxCodesAndTypesSDAO));
            ProjectItemSDAO = projectItemSDAO ?? throw new ArgumentNullException(nameof(projectItemSDAO));
            ProjectCodeSDAO = projectCodeSDAO ?? throw new ArgumentNullException(nameof(projectCodeSDAO));
            CustomerDeliveryAddressDAO = customerDeliveryAddressDAO ?? throw new ArgumentNullException(nameof(customerDeliveryAddressDAO));
        }

        /// <summary>
        /// Get-only properties are set only in the constructor, so one instance can be shared by
        /// several services.
        /// </summary>
        public ICountrySDAO CountrySDAO { get; }

        public ICurrencySDAO CurrencySDAO { get; }

        public IBankSDAO BankSDAO { get; }

        public ITaxCodesAndTypesSDAO TaxCodesAndTypesSDAO { get; }

        public IProjectItemSDAO ProjectItemSDAO { get; }
        public IProjectCodeSDAO ProjectCodeSDAO { get; }
        public ICustomerDeliveryAddressDAO CustomerDeliveryAddressDAO { get; }
    }
}
