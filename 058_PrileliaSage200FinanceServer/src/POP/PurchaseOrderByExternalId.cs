/*
 * Finds a purchase order return by matching one column against a value, for use through the
 * ItemByExternalId base, which is given the system-key DAO and the KeyName string. Find adds a
 * single equality filter, runs the search and returns the first match.
 */
using System.Data.SqlClient;
using Prilelia.Sage200.Finance.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.POP;
using Sage.Common.Data;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Finance.Server.POP
{
    public class PurchaseOrderByExternalId : ItemByExternalId<POPOrderReturn>
    {
        public PurchaseOrderByExternalId(ISystemKeyDAO systemKeyDao) : base(systemKeyDao)
        {
        }

        public override string KeyName => "POPOrderExternalIDColumn";

        public override POPOrderReturn Find(string columnName, string value)
        {
            using (POPOrders purchaseOrders = new POPOrders())
            {
                purchaseOrders.Query.Filters.Add(new Filter(columnName, value));
                purchaseOrders.Find();

                // First is read before the using block disposes the POPOrders collection, so the
                // returned order was taken from the filtered search.
                return purchaseOrders.First;
            }
        }
    }
}
