using Prilelia.API.Types;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.SalesLedger;

namespace Prilelia.Sage200.Finance.Server.Core
{
    /// <summary>
    /// Base Sages DAO with common functionality
    /// </summary>
    public abstract class BaseSDAO : SageDAOBase
    {
        private readonly ICustomerDAO _customerDAO;

        private readonly ISupplierDAO _supplierDAO;

        /// <summary>
        /// Initialises a new instance of the <see cref="BaseSDAO"/> class.
        /// </summary>
        /// <param name="daoServiceAggregate">
        /// The dao service aggregate.
        /// </param>
        public BaseSDAO(
            IDAOServiceAggregate daoServiceAggregate,
            ICustomerDAO customerDAO,
            ISupplierDAO supplierDAO)
            : base(daoServiceAggregate)
        {
            // Both lookups are required at construction so GetSupplier and GetCustomer can call
            // them without null checks.
            Ensure.IsNotNull(nameof(customerDAO), customerDAO);
            Ensure.IsNotNull(nameof(supplierDAO), supplierDAO);
            _customerDAO = customerDAO;
            _supplierDAO = supplierDAO;
        }

        /// <summary>
        /// Gets a supplier from Sage.
        /// </summary>
        /// <param name="reference">
        /// The supplier reference.
        /// </param>
        /// <returns>
        /// The supplier 
        /// </returns>
        public Supplier GetSupplier(string reference)
        {
            // Whatever the supplier DAO returns, including null for an unknown reference, is
            // passed through unchanged.
            return _supplierDAO.GetSupplier(reference);
        }

        /// <summary>
        /// Gets the customer.
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <returns></returns>
        public Sage.Accounting.SalesLedger.Customer GetCustomer(string reference)
        {
            return this._customerDAO.GetCustomerData(reference);
        }
    }
}
