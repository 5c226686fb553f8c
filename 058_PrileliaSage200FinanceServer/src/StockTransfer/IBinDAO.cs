/*
 * Lists bins for browsing in stock transfers, filtered by warehouse name and stock code.
 */
using System.Collections.Generic;
using Prilelia.Sage200.Finance.Server.Types.StockTransfer;
using Prilelia.Sage200.Types.DAO;

namespace Prilelia.Sage200.Finance.Server.StockTransfer
{
	public interface IBinDAO : ISageBaseDAO
	{
		List<BinBrowseDTO> GetBins(string warehouseName, string stockCode);
	}

}
