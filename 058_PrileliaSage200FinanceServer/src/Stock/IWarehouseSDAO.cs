/*
 * Warehouse lookups list warehouses overall or for one stock code, and find a Sage warehouse by
 * code with optional caching. They also find the warehouse item that pairs a warehouse code with a
 * Sage stock item.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.Stock;

namespace Prilelia.Sage200.Finance.Server.Stock
{
	public interface IWarehouseSDAO : ISageBaseDAO
	{
		List<CodeAndNameDTO> Warehouses(string stockCode);
		List<CodeAndNameDTO> Warehouses();
		Warehouse FindWarehouse(string warehouseCode);
		Warehouse FindWarehouse(string warehouseCode, ICacheManager cacheManager);
		WarehouseItem FindWarehouseByStockItem(string warehouseCode, StockItem stockItem);
	}
}
