using Sage.Accounting.SOP;
using Sage.ObjectStore;
using Prilelia.Sage200.Finance.Server.Core;

namespace Prilelia.Sage200.Finance.Server.Validation.Order
{
    /// <summary>
    /// Validator to check if there is any SoPOrder already existing with the given External Id.
    /// </summary>
    public class SalesOrderByExternalId : ItemByExternalId<SOPOrder>
    {
        #region Constructor

        /// <summary>
        /// Initialises new instance of <see cref="SalesOrderByExternalId"/>.
        /// </summary>
        /// <param name="systemKeyDao">SystemKeyDao instance.</param>
        public SalesOrderByExternalId(ISystemKeyDAO systemKeyDao) : base(systemKeyDao)
        {
        }

        #endregion Constructor

        #region Properties

        /// <summary>
        /// Property indicating which KeyName the rule is to check for.
        /// </summary>
        public override string KeyName => "SOPOrderExternalIDColumn";

        #endregion Properties

        /// <summary>
        /// Finds SopOrder.
        /// </summary>
        /// <param name="columnName">Column name.</param>
        /// <param name="value">Coulumn value.</param>
        /// <returns>SopOrder instance if found else null.</returns>
        public override SOPOrder Find(string columnName, string value)
        {
            // The collection is disposed once the first match is read; further matches are
            // ignored.
            using (SOPOrders sopOrders = new SOPOrders())
            {
                // Filters on the column passed in by the caller; when nothing matches, First
                // returns null.
                sopOrders.Query.Filters.Add(new Filter(columnName, value));
                sopOrders.Find();

                return sopOrders.First;
            }
        }
    }
}
