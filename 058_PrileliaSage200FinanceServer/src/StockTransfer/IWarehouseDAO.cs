/*
 * Warehouse browse lookups for stock transfers return one warehouse for a stock code and name, all
 * warehouses for a stock code, or all warehouses.
 */
using System.Collections.Generic;
using Prilelia.Sage200.Finance.Server.Types.StockTransfer;
using Prilelia.Sage200.Types.DAO;

namespace Prilelia.Sage200.Finance.Server.StockTransfer
{
	public interface IWarehouseDAO : ISageBaseDAO
	{
		WarehouseBrowseDTO Find(string stockCode, string warehouseName);
		List<WarehouseBrowseDTO> Warehouses(string stockCode);
		List<WarehouseBrowseDTO> Warehouses();
	}

}
