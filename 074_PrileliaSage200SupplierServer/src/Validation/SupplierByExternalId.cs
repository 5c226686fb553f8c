/*
 * Plugs supplier lookup into the shared ItemByExternalId logic, finding a Sage supplier (as a
 * Trader) by the value in a given external-id column.
 */
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Core;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.TradeLedger;

namespace Prilelia.Sage200.Supplier.Server.Validation
{
	public class SupplierByExternalId : ItemByExternalId<Trader>
	{
		public SupplierByExternalId(ISystemKeyDAO systemKeyDao) : base(systemKeyDao)
		{
		}

		public override string KeyName => "SupplierExternalIdColumn";

		public override Trader Find(string columnName, string externalIdValue)
		{
			// A fresh suppliers collection with one equality filter on the named column; its First
			// entry is returned.
			var supplier = SuppliersFactory.Factory.CreateNew();
			supplier.Query.Filters.Add(new Sage.ObjectStore.Filter(columnName, externalIdValue));
			return supplier.First;
		}
	}
}
