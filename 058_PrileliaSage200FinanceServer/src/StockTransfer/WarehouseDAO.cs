/*
 * Reads Sage warehouse data into WarehouseBrowseDTO records, either for all warehouses or for
 * those linked to one stock item. Stock-code lookups filter StockItems on Code and throw when
 * nothing matches. Records built from a stock item also get holding quantities and stock levels
 * through PopulateBrowseDto. Records built from the plain warehouse list carry only name and
 * description.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.Sage200.Finance.Server.Types.StockTransfer;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.Stock;

namespace Prilelia.Sage200.Finance.Server.StockTransfer
{
	public class WarehouseDAO : SageDAOBase, IWarehouseDAO
	{
		public WarehouseDAO(IDAOServiceAggregate daoServiceAggregate) : base(daoServiceAggregate)
		{
		}

		/// <summary>
		/// Every warehouse is returned with only Name and Description set, because no stock holding
		/// is read here.
		/// </summary>
		public List<WarehouseBrowseDTO> Warehouses()
		{
			return new Warehouses().Cast<Warehouse>().Select(w => new WarehouseBrowseDTO { Name = w.Name, Description = w.Description }).ToList();
		}

		public List<WarehouseBrowseDTO> Warehouses(string stockCode)
		{
			if (string.IsNullOrWhiteSpace(stockCode))
			{
				throw new Exception("Please provide a stock code");
			}
			var items = new StockItems();
			items.Query.Filters.Add(new Sage.ObjectStore.Filter("Code", stockCode));
			// An unknown code throws, so an empty list can only come from an item that has no
			// warehouse records.
			if (items.IsEmpty)
			{
				throw new Exception($"Invalid stock code: '{stockCode}'");
			}
			// Only the first matching item is used, and its warehouse records are sorted by
			// warehouse name.
			return items.First.Warehouses.Cast<WarehouseItem>().Select(w => PopulateBrowseDto(w)).OrderBy(w => w.Name).ToList();
		}

		public WarehouseBrowseDTO Find(string stockCode, string warehouseName)
		{
			if (string.IsNullOrWhiteSpace(warehouseName))
			{
				throw new Exception("Please provide a warehouse");
			}
			// Without a stock code the search uses the plain warehouse list, so quantities stay
			// unset. A null name on either side compares as an empty string.
			if (string.IsNullOrWhiteSpace(stockCode))
			{
				var whDto = new Warehouses()
					.Cast<Warehouse>()
					.Where(w => (w.Name ?? "") == (warehouseName ?? ""))
					.Select(w => new WarehouseBrowseDTO { Name = w.Name, Description = w.Description }).FirstOrDefault();
				if (whDto == null)
				{
					throw new Exception($"No warehouse found with name {warehouseName}");
				}
				return whDto;
			}

			var items = new StockItems();
			items.Query.Filters.Add(new Sage.ObjectStore.Filter("Code", stockCode));
			if (items.IsEmpty)
			{
				throw new Exception($"Invalid stock code: '{stockCode}'");
			}
			// Unlike the branch above, a warehouse that the item has no record for yields null
			// here rather than an exception.
			return items.First.Warehouses.Cast<WarehouseItem>().Where(w => (w.Warehouse.Name ?? "") == (warehouseName ?? "")).Select(w => PopulateBrowseDto(w)).FirstOrDefault();
		}


		private WarehouseBrowseDTO PopulateBrowseDto(WarehouseItem item)
		{
			return new WarehouseBrowseDTO() {
				Name = item.Warehouse.Name,
				Description = item.Warehouse.Description,
				OnOrder = item.Holding.QuantityOnPOPOrder,
				Allocated = item.Holding.QuantityAllocated,
				FreeStock = item.Holding.FreeStockAvailable,
				TotalInStock = item.Holding.QuantityInStock,
				ReorderLevel = item.ReorderLevel,
				MinimumLevel = item.MinimumLevel,
				MaximumLevel = item.MaximumLevel
			};
		}
	}
}
