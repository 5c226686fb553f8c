/*
 * Finds a Sage customer whose named column holds a given value, serving the external-id lookup in
 * its base class; KeyName supplies the key name the base class works with.
 */
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Core;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.TradeLedger;
using Sage.ObjectStore;

// ReSharper disable once CheckNamespace
namespace Prilelia.Sage200.Customers.Server.Validation
{
    public class CustomerByExternalId : ItemByExternalId<Trader>
    {
        public CustomerByExternalId(ISystemKeyDAO systemKeyDao) : base(systemKeyDao)
        {
        }

        public override string KeyName => "CustomerExternalIdColumn";

        public override Trader Find(string columnName, string value)
        {
            Sage.Accounting.SalesLedger.Customers customers = CustomersFactory.Factory.CreateNew();
            customers.Query.Filters.Add(new Filter(columnName, value));
            // With several matches, only the first in query order comes back.
            return customers.First;
        }
    }
}
