/*
 * Stock transfer lookups list stock items between a source and a destination warehouse and bin.
 * They also return a stock unit as text from a long primary key and give the traceable type for a
 * stock code.
 */
using System.Collections.Generic;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Types.DAO;

namespace Prilelia.Sage200.Finance.Server.StockTransfer
{
	public interface IStockItemDAO : ISageBaseDAO
	{
		List<StockItemBrowseDTO> GetStockItems(string fromWarehouse, string fromBin, string toWarehouse, string toBin);
        string GetStockUnit(long stockItemPrimaryKey);
		TraceableType GetTraceableType(string stockCode);
	}
}
